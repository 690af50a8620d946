Imports SMME.Project

' The exports as frmSmme and the project tree run them once their save dialogs have a path: a
' song to SPC through the tree view, and the project to ROM/IPS through PreProcessProject's deep
' copy + AutoAddEvents, then Project.ExportRom/ExportIps (frmWorker + the async job).
Public Class ExportTests
    Private Shared Function TempFile(ext As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "smme-export-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    ' frmSmme's PreProcessProject: AutoEvents on (the default) exports a deep copy with the events added.
    Private Shared Function PreProcess(P As Project.Project, Options As Project.Project.ExportOptions) As Project.Project
        If Not Options.AutoEvents Then Return P
        Dim P2 = P.MakeDeepCopy2(True)
        P2.AutoAddEvents()
        Return P2
    End Function

    ' Runs an export that ends with MsgBox("Done."), closing each message box as it appears.
    Private Shared Sub WithoutPerson(act As System.Action)
        Using t As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray()
                                       If Not TypeOf f Is Forms.frmWorker Then f.Close()
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
    End Sub

    Private Shared Sub ApplyIps(ips As Byte(), rom As Byte())
        Assert.Equal("PATCH", Text.Encoding.ASCII.GetString(ips, 0, 5))
        Dim i = 5
        Do Until Text.Encoding.ASCII.GetString(ips, i, 3) = "EOF"
            Dim off = CInt(ips(i)) << 16 Or CInt(ips(i + 1)) << 8 Or ips(i + 2), len = CInt(ips(i + 3)) << 8 Or ips(i + 4)
            If len > 0 Then
                Array.Copy(ips, i + 5, rom, off, len) : i += 5 + len
            Else                                                       ' RLE: count, byte
                For k = 0 To (CInt(ips(i + 5)) << 8 Or ips(i + 6)) - 1 : rom(off + k) = ips(i + 7) : Next
                i += 8
            End If
        Loop
        Assert.Equal(ips.Length, i + 3)
    End Sub

    <Fact> Public Sub SongExportsAsSpcFile()
        Dim P = TestProject.Build(), path = TempFile(".spc")
        Try
            ' An edited song's unchanged pattern, bound to a tree node as the tree binds it: the
            ' export's copy gets the auto events, the open project's tree is left as it was.
            Dim Node As New Windows.Forms.TreeNode
            P.Collections(2).Songs(0).Sheets(0).Patterns(0).AddNote(40, 24, 12)
            P.Collections(2).Songs(0).Sheets(0).Patterns(1).TreeViewItem = Node
            Using tv As New Controls.ctlProjectTreeView
                tv.ExportSpcFile(P.Collections(1).Songs(1), path)
            End Using
            Assert.Equal(Drawing.Color.Empty, Node.ForeColor)
            Dim spc = File.ReadAllBytes(path), rom = File.ReadAllBytes(TestProject.RomPath)
            Assert.Equal(&H10200, spc.Length)
            Assert.Equal("SNES-SPC700 Sound File Data v0.30", Text.Encoding.ASCII.GetString(spc, 0, 33))
            Dim ram = spc.Skip(&H100).Take(&H10000).ToArray()
            ' the collection's blocks at their SPC addresses: note table, instrument 24, sample 24's BRR
            Assert.Equal(rom.Skip(&H280004).Take(24), ram.Skip(&H5800).Take(24))
            Assert.Equal(rom.Skip(&H280084).Take(6), ram.Skip(&H6C90).Take(6))
            Assert.Equal(New Byte() {&H16, &HB5}, ram.Skip(&H6D60).Take(2))
            Assert.Equal(rom.Skip(&H280096).Take(9), ram.Skip(&HB516).Take(9))
            ' the song alone: table -> song at 582A playing its sheet (at 5830) twice, then end
            Assert.Equal(New Byte() {&H2A, &H58, 2, 0, &H30, &H58, 0, 0, &H40, &H58}, ram.Skip(&H5828).Take(10))
            Assert.Equal(5, ram(&HF4))                                 ' first song of a non-common set

            ' A loop back to the entry after the repeated sheet points at that entry.
            Dim Song = P.Collections(1).Songs(1)
            Song.AddSequenceItem(New SequenceItem(Song.Sheets(0)))
            Song.SetSequenceLoopIndex(1)
            Using tv As New Controls.ctlProjectTreeView
                tv.ExportSpcFile(Song, path)
            End Using
            ram = File.ReadAllBytes(path).Skip(&H100).Take(&H10000).ToArray()
            Assert.Equal(New Byte() {&H2A, &H58, 2, 0, &H36, &H58, &H36, &H58, &HFF, 0, &H2E, &H58}, ram.Skip(&H5828).Take(12))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact> Public Sub RomExportReadsBackWithTheChange()
        Dim P = TestProject.Build(), path = TempFile(".smc")
        Try
            P.Collections(1).Songs(0).Sheets(0).Patterns(0).AddNote(40, 24, 12)
            Dim Options = Project.Project.ExportOptions.FromConfig
            WithoutPerson(Sub() PreProcess(P, Options).ExportRom(path, Options))

            Dim R = Project.Project.NewProject(path)
            Dim pat = R.Collections(1).Songs(0).Sheets(0).Patterns(0)
            Assert.Equal({"0:36:24", "24:40:12"}, pat.Notes.Select(Function(n) n.Tick & ":" & n.NoteValue & ":" & n.Length))
            ' AutoAddEvents' start events come back as what they stand for (SetPanning = ChannelPan)
            Assert.Contains(pat.Events, Function(e) e.EventType = EventTypes.ChannelPan AndAlso e.Param1 = 10)
            Assert.Equal(1, R.Collections(2).Songs(0).Sheets(0).Patterns(0).Notes.Count)
            Assert.Equal(File.ReadAllBytes(TestProject.RomPath).Take(&H7E7E1), File.ReadAllBytes(path).Take(&H7E7E1))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact> Public Sub IpsPatchGivesTheExportedRom()
        Dim P = TestProject.Build(), rom = TempFile(".smc"), ips = TempFile(".ips")
        Try
            P.Collections(1).Instruments.Last.AdsrAttack = 3
            P.Collections(1).Instruments.Last.RaiseContentChanged()
            ' options apart from the configuration's: the IPS job must use the ones it is given
            Dim Options = Project.Project.ExportOptions.FromConfig
            Options.Alignment = Project.Project.ExportAlignmentOptions.Compact
            Dim P2 = PreProcess(P, Options)
            WithoutPerson(Sub() P2.ExportRom(rom, Options))
            WithoutPerson(Sub() P2.ExportIps(ips, Options))

            Dim patched = File.ReadAllBytes(TestProject.RomPath)
            ApplyIps(File.ReadAllBytes(ips), patched)
            Assert.Equal(File.ReadAllBytes(rom), patched)
            Assert.Equal(3, Project.Project.NewProject(rom).Collections(1).Instruments.Last.AdsrAttack)
        Finally
            File.Delete(rom) : File.Delete(ips)
        End Try
    End Sub

    <Fact> Public Sub ExportOfTooLongSampleRefusesWithItsMessage()
        Dim P = TestProject.Build(), path = TempFile(".smc")
        Dim sf = P.Collections(1).SoundFiles(0)
        sf.Rename("Long")
        P.Collections(1).AddSoundFileFromSoundFile(P.Collections(2).SoundFiles(0))     ' one follows it
        sf.BrrData = New Byte(2200 * 9 - 1) {}
        sf.RaiseContentChanged()
        Dim Options = Project.Project.ExportOptions.FromConfig
        Dim ex = Assert.Throws(Of Exceptions.DataTooLongException)(Sub() PreProcess(P, Options).ExportRom(path, Options))
        Assert.StartsWith("Sample Data is too long", ex.Message)
        Assert.False(File.Exists(path))
    End Sub

    <Fact> Public Sub IpsRecordsSplitAt64KAndEndAt16MiB()
        Dim ips As New Formats.IpsFile
        ips.AddData(&H10, New Byte(69999) {})
        ips.AddRLE(&H20000, &HFF, 70000)
        Assert.Equal({"REG   000010   65535", "REG   01000F   4465", "RLE   020000   65535", "RLE   02FFFF   4465"},
                     ips.Blocks.Select(Function(b) b.Dump()))
        ips.AddData(&HFFFFF0, New Byte(15) {})
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() ips.AddData(&HFFFFF0, New Byte(16) {}))
    End Sub
End Class
