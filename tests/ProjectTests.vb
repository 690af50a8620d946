Imports SMME.Project

Public Class ProjectTests
    <Fact> Public Sub NewProjectImportsTheRom()
        Dim P = TestProject.Build()
        Assert.Equal(25, P.Collections.Length)
        Assert.Equal(1, P.Collections(0).Songs.Length)
        Assert.Equal(0, P.Collections(0).Instruments.Single().NspcIndex)
        Assert.Single(P.Collections(0).SoundFiles)
        ' Collection 0 is the only differing case, so collections 1 through 24 are checked in one
        ' loop against the same expected counts and instrument index.
        For i = 1 To 24
            Assert.Equal(2, P.Collections(i).Songs.Length)
            Assert.Equal(24, P.Collections(i).Instruments.Single().NspcIndex)
            Assert.Single(P.Collections(i).SoundFiles)
        Next

        ' A percussion hit takes its step: the notes after it keep their ticks, and it exports as it came.
        Dim Rom = TestRom.Build(), RomFile = IO.Path.GetTempFileName()
        Array.Copy(New Byte() {&HC, &HFA, &H18, &HA0, &HCA, &HA4, &HA5, 0}, 0, Rom, &H280078, 8)
        Try
            File.WriteAllBytes(RomFile, Rom)
            ' NewProject takes a path, so the patched ROM goes through a temp file; song 1 of
            ' collection 1 is where the assertions look for the patched bytes.
            Dim Song = Project.Project.NewProject(RomFile).Collections(1).Songs(1)
            Dim Pat = Song.Sheets(0).Patterns(0)
            Assert.Equal({0, 24, 36}, Pat.Notes.Select(Function(n) n.Tick))
            Assert.Equal(12, Pat.Events.Single(Function(e) e.EventType = EventTypes.Percussion).Tick)
            Using tv As New Controls.ctlProjectTreeView
                ' The export overwrites RomFile, so the read below checks the exported bytes.
                tv.ExportSpcFile(Song, RomFile)
            End Using
            Assert.Contains("FA-18-0C-7F-A0-CA-A4-A5-00", BitConverter.ToString(File.ReadAllBytes(RomFile)))
        Finally
            ' The temp file is removed even when an assertion fails.
            File.Delete(RomFile)
        End Try
    End Sub
End Class
