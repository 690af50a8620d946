Imports SMME.Project

''' <summary>Organising items (issue 9), through the Project methods the tree's menus call.</summary>
Public Class ProjectJobTests
    ' A reverted song gets fresh sheets from the base ROM, and its sequence must play those sheets.
    <Fact> Public Sub RevertedSongPlaysItsOwnSheets()
        Dim P = TestProject.Build()
        Dim S = P.Collections(1).Songs(0)
        S.RevertToBaseRom()
        Assert.NotEmpty(S.Sequence)
        Assert.All(S.Sequence.Where(Function(i) i.Sheet IsNot Nothing), Sub(i) Assert.Contains(i.Sheet, S.Sheets))
    End Sub

    ' A copied instrument is new and needs its own id, or the saved project can't be opened.
    <Fact> Public Sub CopiedInstrumentGetsAnId()
        Dim P = TestProject.Build()
        Dim Source = P.Collections(1).Instruments(0)
        Dim Target = P.Collections(2)
        Target.ChildDict.Remove(Target.Instruments(0).Name)
        Target.AddInstrumentFromInstrument(Source)
        Dim Copy = Target.Instruments.Single()
        Assert.NotSame(Source, Copy)
        Assert.NotEqual(-1, Copy.InstrumentId)
        Assert.NotEqual(Source.InstrumentId, Copy.InstrumentId)
    End Sub
End Class
