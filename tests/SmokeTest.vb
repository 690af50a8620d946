' The synthetic ROM the tests run on is built at full size, and the base-ROM check refuses it.
Public Class SmokeTest
    <Fact> Public Sub TestRomIsBuiltAndRefused()
        Dim path = IO.Path.GetTempFileName()
        Try
            TestRom.WriteTo(path)
            Assert.Equal(&H300000L, New FileInfo(path).Length)
            Assert.False(SM.Verify.IsRomCompatible(path))
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
