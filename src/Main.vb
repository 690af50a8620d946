Option Explicit On
Option Strict On


Imports SMME.Forms
Imports System.Threading


Public Module Main

    ''' <summary>
    ''' Only the categories listed here have their switch turned on at startup.
    ''' </summary>
    Dim EnabledTraceCategories() As TraceCategories = {
     TraceCategories.Always,
     TraceCategories.Exceptions,
     TraceCategories.Uncategorized,
     TraceCategories.Import,
     TraceCategories.Export,
     TraceCategories.PatternControl,
     TraceCategories.Testing
    }

    ''' <summary>
    ''' Main entrypoint for the entire application; the Trace Categories enabled here will
    ''' be shown in the trace output. If the IDE is open and running, the trace output is
    ''' presented inside the Output window, and includes basic color coding.
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Public Sub Main()

        ' An exception escaping startup or the form's message loop is shown in the crash form
        ' instead of ending the process unreported.
        Try

            ' initializes all core members; should be called on the main thread 
            App_Init()

            ' begin initializing the main form
            Dim form = New frmSmme

            ' An exception thrown inside the message loop (in Load or an event handler) is
            ' otherwise handled there (Mono prints it and exits); rethrown, it leaves
            ' Application.Run for the Catch below.
            AddHandler Application.ThreadException, Sub(sender, e) Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.Exception).Throw()

            ' Blocks until the main form closes; everything below runs only after that.
            Application.Run(form)


            ' if we reach this point then frmSMME is about to close; if there are any secondary 
            ' threads left running they must be closed now manually; the Application.Exit() command
            ' should have accomplished this but we do it again as extra insurance so that the app
            ' can properly set itself free from memory if desired
            If ExtraThreads IsNot Nothing Then
                DOCL("checking " & ExtraThreads.Count & " extra threads", TraceCategories.Threads)
                For Each t In ExtraThreads
                    ' Only threads still running are aborted; finished or unstarted threads are
                    ' skipped.
                    If t IsNot Nothing AndAlso t.IsAlive Then
                        t.Abort()
                    End If
                Next
            End If

        Catch ex As Exception
            frmCrash.ShowException(Dump(ex))
        End Try
    End Sub

    ''' <summary>
    ''' This should be called as the first line on the first form in Application.Run() for a
    ''' VB.NET WindowsForms app; For some reason all other code should come after this sub
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub App_Init()

        ' this makes sure that we don't get the archaic 3d bevel borders; VB.NET standard
        ' project templates apparently promote this as a default behavior?!
        System.Windows.Forms.Application.EnableVisualStyles()

        ' Runs during startup, before the main form is created.
        FolderCheck()

        'Set the enabled trace categories
        SetEnabledTraceCategories()


        'Set the debug output indent size to 2
        Debug.IndentSize = 2


    End Sub

    Private Sub SetEnabledTraceCategories()

        'Enable each trace category
        For Each TraceCategory In EnabledTraceCategories
            ' Switches for categories not in the list are left as they are.
            TraceCategorySwitches(TraceCategory) = True
        Next

    End Sub


    ''' <summary>
    ''' this verifies that the My SMME Projects folder in the current User/Account directory exists
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FolderCheck()
        'If the My SMME projects folder doesn't exist, create it.

        Dim path As String = EEV("%USERPROFILE%\My SMME Projects")
        ' CreateDirectory also creates missing parent folders; the Exists check only skips the
        ' call when the folder is already there.
        If IO.Directory.Exists(path) = False Then IO.Directory.CreateDirectory(path)
    End Sub



End Module
