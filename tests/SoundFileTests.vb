Imports System.Reflection
Imports System.Windows.Forms
Imports SMME.Controls

' Sound files as the project tree's menu handlers import and save them once their file dialogs
' have a path, and as the instrument view plays them from its piano.
Public Class SoundFileTests
    ''' <summary>An 8-bit mono 32000 Hz wave: unsigned samples, 128 is silence.</summary>
    Private Shared Sub WriteWave(FilePath As String, Data As Byte())
        Using bw As New BinaryWriter(File.Create(FilePath))
            bw.Write("RIFF".ToCharArray()) : bw.Write(36 + Data.Length) : bw.Write("WAVEfmt ".ToCharArray())
            bw.Write(16) : bw.Write(1S) : bw.Write(1S) : bw.Write(32000) : bw.Write(32000)
            bw.Write(1S) : bw.Write(8S) : bw.Write("data".ToCharArray()) : bw.Write(Data.Length) : bw.Write(Data)
        End Using
    End Sub

    ''' <summary>Answers a message box by the button named, noting its text in Texts.</summary>
    Private Shared Function Reply(Texts As List(Of String), Button As String) As Action(Of Form)
        Return Sub(d)
                   Texts.Add(CStr(d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d)))
                   ProjectJobTests.Press(d, Button)
               End Sub
    End Function

    <Fact> Public Sub EightBitWaveImportsSavesBackAndATakenNameImportsTheRenamedCopy()
        Dim P = TestProject.Build(), d = ProjectJobTests.TempDir(), src = ProjectJobTests.TempDir()
        Try
            P.ProjectFolder = d
            Dim c1 = P.Collections(1), Wav = Path.Combine(src, "tone.wav")
            WriteWave(Wav, {128, 136, 120, 255, 0})
            Using tv As New ctlProjectTreeView
                tv.ImportSoundFileToCollection(c1, Wav)
                Dim Tone = c1.SoundFiles.Last()
                Assert.Equal(New Short() {0, 2048, -2048, 32512, -32768}, Tone.WaveData)
                ' Saved as a 16-bit mono 32000 Hz file: 64000 bytes a second.
                tv.ExportWaveFile(Tone, Path.Combine(src, "out.wav"))
                Assert.Equal(64000, BitConverter.ToInt32(File.ReadAllBytes(Path.Combine(src, "out.wav")), 28))
                ' Another tone.wav: its name is taken in the project folder; renamed, it comes in as tone2.
                WriteWave(Wav, {128, 160, 96})
                Dim Texts As New List(Of String)
                ProjectJobTests.Answering(Sub() tv.ImportSoundFileToCollection(c1, Wav), Reply(Texts, "Yes"), ProjectJobTests.FilePath(Path.Combine(d, "tone2.wav")))
                Assert.Equal({"File with same name exists in the project folder. Rename?"}, Texts)
                Dim Tone2 = c1.SoundFiles.Last()
                Assert.Equal(("tone2", "tone2.wav"), (Tone2.Name, Tone2.Filename))
                Assert.Equal(New Short() {0, 8192, -8192}, Tone2.WaveData)
                ' A loud wave encodes, and the same file over 64 KiB imported again reuses the project's copy.
                Dim Loud = Path.Combine(src, "loud.wav")
                WriteWave(Loud, Enumerable.Range(0, 70000).Select(Function(i) CByte(128 + 127 * Math.Sin(i * 0.5))).ToArray())
                tv.ImportSoundFileToCollection(c1, Loud)
                Assert.Equal(39384, c1.SoundFiles.Last().BrrData.Length)
                ProjectJobTests.Answering(Sub() tv.ImportSoundFileToCollection(P.Collections(2), Loud))
                Assert.Equal("loud.wav", P.Collections(2).SoundFiles.Last().Filename)
            End Using
        Finally
            Directory.Delete(d, True) : Directory.Delete(src, True)
        End Try
    End Sub

    <Fact> Public Sub PianoOnATooLongSampleShowsTheExportsMessage()
        Dim P = TestProject.Build(), d = ProjectJobTests.TempDir()
        Try
            P.ProjectFolder = d
            Dim c1 = P.Collections(1), Wav = Path.Combine(d, "long.wav")
            WriteWave(Wav, New Byte(10 * 32000 - 1) {})                   ' 10 s
            Using tv As New ctlProjectTreeView
                tv.ImportSoundFileToCollection(c1, Wav)
            End Using
            Using f As New Form With {.Size = New Drawing.Size(1000, 700)}
                Dim v As New ctlInstrumentView With {.Dock = DockStyle.Fill}
                f.Controls.Add(v)
                f.Show()
                v.LoadInstrument(c1.Instruments(0))
                ' The sample dropped on the view links it to the instrument.
                Dim Drop As New DragEventArgs(New DataObject(c1.SoundFiles.Last()), 0, 0, 0, DragDropEffects.Link, DragDropEffects.Link)
                GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {Drop})
                Dim Piano = v.Controls.Find("Piano", True).Single()
                Dim Press = GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                Dim Texts As New List(Of String)
                ProjectJobTests.Answering(Sub() Press.Invoke(Piano, {New MouseEventArgs(MouseButtons.Left, 1, Piano.Width \ 2, Piano.Height - 2, 0)}), Reply(Texts, "OK"))
                Assert.Matches("^Sample Data is too long \(\d+ bytes\)\. It should be no more than 19178 bytes\.$", Texts.Single())
            End Using
        Finally
            Directory.Delete(d, True)
        End Try
    End Sub
End Class
