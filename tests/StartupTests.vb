Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports SMME.Configuration
Imports SMME.Forms

''' <summary>
''' Startup: App_Init, frmSmme's Load with the base-ROM check, Options, Check for
''' Updates. The modal dialogs are answered from a timer, as a person would. Settings live in the
''' registry Mono emulates; each test puts back what it found there.
''' </summary>
Public Class StartupTests
    Private Shared Function FindButton(c As Control, Text As String) As Button
        If TypeOf c Is Button AndAlso c.Text = Text Then Return c
        For Each Child As Control In c.Controls
            Dim b = FindButton(Child, Text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Answers the modal dialogs in turn by pressing the named buttons; Seen gets each one's
    ''' message (Mono's message box keeps it in msgbox_text) or, for other dialogs, the title.
    ''' A dialog is answered on the tick after the one that finds it, once Mono's file dialog has
    ''' listed its folder (its lister thread fails on a dialog closed before that).
    ''' </summary>
    Private Class Answerer
        Implements IDisposable
        Private WithEvents Clock As New Timer With {.Interval = 500}
        Private ReadOnly Answers As Queue(Of String)
        Private Found As Form
        Public ReadOnly Seen As New List(Of String)

        Sub New(ParamArray Answers As String())
            Me.Answers = New Queue(Of String)(Answers)
            Clock.Start()
        End Sub

        Private Sub OnTick() Handles Clock.Tick
            Dim d = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
            If d IsNot Found Then Found = d : Return
            If d Is Nothing Then Return
            Dim Msg = d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Seen.Add(If(Msg Is Nothing, d.Text, CStr(Msg.GetValue(d))))
            ' A dialog not foreseen is closed, so the test fails instead of waiting for a person.
            Dim b = If(Answers.Count = 0, Nothing, FindButton(d, Answers.Dequeue()))
            If b Is Nothing Then d.Close() Else b.PerformClick()
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            Clock.Dispose()
        End Sub
    End Class

    ''' <summary>Runs Body with the settings as the registry holds them, and puts them back after.</summary>
    Private Shared Sub WithSettings(Body As Action)
        GlobalConfig = Nothing
        Dim Before As New Config
        Try
            Body()
        Finally
            Before.Save()
            GlobalConfig = Nothing
            ' The closed main window must not stay the program's main form for later tests.
            GetType(frmSmme).GetField("_MainForm", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        End Try
    End Sub

    ' The runner's own arguments are the program's command line here; the test runs in an empty
    ' folder so a relative test-assembly path (as the README's command gives) is not a file there.
    <Fact> Public Sub StartupWithARefusedRomEndsInAnEmptyMainWindow()
        Dim Home = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "smme-startup-" & Process.GetCurrentProcess().Id)).FullName
        Dim OldDir = Environment.CurrentDirectory
        Dim OldProfile = Environment.GetEnvironmentVariable("USERPROFILE")
        Environment.SetEnvironmentVariable("USERPROFILE", Home)
        Environment.CurrentDirectory = Home
        Dim Projects = EEV("%USERPROFILE%\My SMME Projects")   ' Home/My SMME Projects under MONO_IOMAP=all
        Try
            WithSettings(Sub()
                             SMME.Main.App_Init()
                             Assert.True(Directory.Exists(Projects))
                             Assert.False(File.Exists(Environment.GetCommandLineArgs()(1)))

                             GlobalConfig.BaseRomPath = TestProject.RomPath
                             GlobalConfig("CheckForUpdates") = False
                             GlobalConfig.Save()
                             Using Dialogs As New Answerer("Yes", "Cancel", "OK"), Win As New frmSmme
                                 Win.Show()
                                 Assert.Equal(3, Dialogs.Seen.Count)
                                 Assert.StartsWith("This ROM file is not compatible", Dialogs.Seen(0))
                                 Assert.Equal("Open ROM File", Dialogs.Seen(1))
                                 Assert.StartsWith("Canceled browsing", Dialogs.Seen(2))
                                 Assert.True(Win.Visible)
                                 Assert.Null(Win.Project)
                                 Dim FileMenu = CType(Win.MainMenuStrip.Items("miFile"), ToolStripMenuItem).DropDownItems
                                 Assert.True(FileMenu("mnuFileNew").Enabled AndAlso Not FileMenu("miFileSave").Enabled)
                                 Assert.Equal("", New Config().BaseRomPath)
                                 Win.Close()
                             End Using
                             ' A project named on the command line, on the refused ROM: the message
                             ' File › Open gives, then the main window with no project.
                             Dim Arg = Path.Combine(Home, Environment.GetCommandLineArgs()(1))
                             Directory.CreateDirectory(Path.GetDirectoryName(Arg))
                             TestProject.Build().SaveProject(Arg)
                             Using Dialogs As New Answerer("OK", "Cancel", "OK"), Win As New frmSmme
                                 Win.Show()
                                 Assert.StartsWith("Orignal base ROM not found.", Dialogs.Seen.Last())
                                 Assert.True(Win.Visible)
                                 Assert.Null(Win.Project)
                                 Win.Close()
                             End Using
                         End Sub)
        Finally
            Environment.CurrentDirectory = OldDir
            Environment.SetEnvironmentVariable("USERPROFILE", OldProfile)
            If Directory.Exists(Projects) Then Directory.Delete(Projects)
            Directory.Delete(Home, True)
        End Try
    End Sub

    ' The grid edits a copy; OK saves it. A value changed in memory but not saved (as browsing
    ' for a ROM sets LastFolder_ROMs) is kept in that copy.
    <Fact> Public Sub OptionsOkSavesSettingsThatHoldAfterRestart()
        WithSettings(Sub()
                         GlobalConfig.LastFolder_ROMs = "/roms"
                         Using Options As New frmOptions
                             Options.Show()
                             Options.TypeDesc.Properties("Default Author").SetValue(Options.TypeDesc, "Someone")
                             Options.TypeDesc.Properties("Auto Check For Updates").SetValue(Options.TypeDesc, True)
                             FindButton(Options, "OK").PerformClick()
                         End Using
                         Dim Restarted As New Config
                         Assert.Equal("Someone", Restarted.Author)
                         Assert.Equal(True, Restarted("CheckForUpdates"))
                         Assert.Equal("/roms", Restarted.LastFolder_ROMs)
                     End Sub)
    End Sub

    ' Check for Updates reads the version file at the UpdateCheckUrl setting.
    <Fact> Public Sub CheckForUpdatesTellsLatestOrOffersNewer()
        Dim Own = GetType(frmSmme).Assembly.GetName().Version
        Dim Served As String = Nothing
        Dim Port = New Random().Next(20000, 30000)
        Dim Server As New HttpListener
        Server.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Server.Start()
        Dim Serve As New Threading.Thread(Sub()
                                              Try
                                                  Do
                                                      Dim c = Server.GetContext()
                                                      Dim Body = Text.Encoding.ASCII.GetBytes(Served & vbLf & "http://127.0.0.1/download" & vbLf)
                                                      c.Response.OutputStream.Write(Body, 0, Body.Length)
                                                      c.Response.Close()
                                                  Loop
                                              Catch ex As HttpListenerException
                                              Catch ex As ObjectDisposedException
                                              End Try
                                          End Sub) With {.IsBackground = True}
        Serve.Start()
        WithSettings(Sub()
                         GlobalConfig("UpdateCheckUrl") = "http://127.0.0.1:" & Port & "/version.txt"
                         Using Dialogs As New Answerer("OK", "No"), Win As New frmSmme
                             Served = Own.ToString()
                             Win.CheckForUpdates()
                             Served = (Own.Major + 1) & ".0"
                             Win.CheckForUpdates()
                             Assert.Equal("You have the latest version of SMME.", Dialogs.Seen(0))
                             Assert.StartsWith("There is a new version of SMME available." & vbCrLf & "Version: " & Served, Dialogs.Seen(1))
                         End Using
                     End Sub)
        Server.Close()
    End Sub

    <Fact> Public Sub IsNewerVersionComparesPartByPart()
        Dim v = GetType(frmSmme).Assembly.GetName().Version
        Using Win As New frmSmme
            Dim IsNewer = Function(s As String) CBool(GetType(frmSmme).GetMethod("IsNewerVersion", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Win, {s}))
            Assert.False(IsNewer(v.ToString()))
            Assert.False(IsNewer(v.Major & "." & v.Minor & "." & v.Build))       ' a missing part is 0
            Assert.True(IsNewer(v.Major & "." & v.Minor & "." & v.Build & "." & (v.Revision + 1)))
            Assert.False(IsNewer((v.Major - 1) & "." & (v.Minor + 99)))
        End Using
    End Sub

    ' The crash form shows Dump's text: every exception of the chain, each stack on lines of its own.
    <Fact> Public Sub DumpListsTheChainWithItsStack()
        Dim Caught As Exception = Nothing
        Try
            Throw New InvalidOperationException("outer", New IOException("inner"))
        Catch ex As Exception
            Caught = ex
        End Try
        Dim Text = Dump(Caught)
        Assert.StartsWith("Exception [0]: outer", Text)
        Assert.Contains(Environment.NewLine & "Stack:" & Environment.NewLine, Text)
        Assert.Contains("Exception [1]: inner", Text)
    End Sub
End Class
