Imports SMME.Project

Public Class ProjectTests
    <Fact> Public Sub NewProjectImportsTheRom()
        Dim P = TestProject.Build()
        Assert.Equal(25, P.Collections.Length)
        Assert.Equal(1, P.Collections(0).Songs.Length)
        Assert.Equal(0, P.Collections(0).Instruments.Single().NspcIndex)
        Assert.Single(P.Collections(0).SoundFiles)
        For i = 1 To 24
            Assert.Equal(2, P.Collections(i).Songs.Length)
            Assert.Equal(24, P.Collections(i).Instruments.Single().NspcIndex)
            Assert.Single(P.Collections(i).SoundFiles)
        Next
    End Sub

    ' The file's ROM check refuses the synthetic ROM, so the header is read here field by field
    ' and the items through their own readers, as ReadFromProjectFileV1 does after the check.
    <Fact> Public Sub SavedProjectReadsBack()
        Dim P = TestProject.Build()
        P.Author = "Someone"
        Dim FilePath = IO.Path.Combine(IO.Path.GetTempPath(), "smme-test.SmmeProj")
        P.SaveProject(FilePath)
        Using br As New BinaryReader(File.OpenRead(FilePath))
            Assert.Equal("SMMEPROJ", Text.Encoding.ASCII.GetString(br.ReadBytes(8)))
            Assert.Equal(1UI, br.ReadUInt32())
            Dim Name = P.Name
            P.Name = ""
            P.CommonReadFromProjectFile(br)
            Assert.Equal(Name, P.Name)
            Assert.Equal(25, P.ChildFileIndices.Count)
            Assert.Equal(ProjectTypes.SmRom, CType(br.ReadByte(), ProjectTypes))
            Assert.Equal(TestProject.RomPath, br.ReadString())
            Assert.Equal(P.BaseRomHash, br.ReadBytes(br.ReadUInt16()))
            Assert.Equal("Someone", br.ReadString())
            br.ReadString() : br.ReadString() : br.ReadInt32() : br.ReadUInt32() : br.ReadByte()
            Dim Counts As New Dictionary(Of ProjectItemTypes, Integer)
            For i = 1 To br.ReadInt32()
                Dim ItemType As ProjectItemTypes = br.ReadByte()
                Select Case ItemType
                    Case ProjectItemTypes.Collection : Collection.ReadFromProjectFile(br)
                    Case ProjectItemTypes.Instrument : Instrument.ReadFromProjectFile(br)
                    Case ProjectItemTypes.Pattern : Pattern.ReadFromProjectFile(br)
                    Case ProjectItemTypes.Sheet : Sheet.ReadFromProjectFile(br)
                    Case ProjectItemTypes.Song : Song.ReadFromProjectFile(br)
                    Case ProjectItemTypes.SoundFile : SoundFile.ReadFromProjectFile(br)
                    Case Else : Throw New InvalidDataException(ItemType.ToString)
                End Select
                Counts(ItemType) = If(Counts.ContainsKey(ItemType), Counts(ItemType), 0) + 1
            Next
            Assert.Equal(25, Counts(ProjectItemTypes.Collection))
            Assert.Equal(1 + 24 * 2, Counts(ProjectItemTypes.Song))
            Assert.Equal(P.Collections.Sum(Function(c) c.Instruments.Length), Counts(ProjectItemTypes.Instrument))
        End Using
    End Sub
End Class
