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
End Class
