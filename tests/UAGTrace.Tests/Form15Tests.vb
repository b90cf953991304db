Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' Runs Form15 as the program makes it, on the stand-in UAG server that stubs/uag-server lays out,
''' answering its message boxes in turn and keeping their texts.
''' </summary>
Public Class Form15Tests
    Implements IDisposable

    ''' <summary>
    ''' Every path below is built under this folder, so UAG_SERVER must be set before any test runs.
    ''' </summary>
    Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("UAG_SERVER")
    Shared ReadOnly Tracelog As String = Server & "/UAG/common/bin/tracing/tracelog.exe"
    Shared ReadOnly Session As String = Server & "/UAG/common/bin/tracing/sessions/Forefront_UAG"
    Shared ReadOnly TraceInc As String = Server & "/UAG/von/InternalSite/inc/trace.inc"
    ''' <summary>
    ''' The "C:" segment is a plain folder inside the server folder, because the tracing command
    ''' line gives C:/Windows/debug/... relative to the working folder that the shared constructor
    ''' sets.
    ''' </summary>
    Shared ReadOnly TraceFile As String = Server & "/C:/Windows/debug/Forefront_UAG.bin"
    Shared ReadOnly Desktop As String = Server & "/Desktop"
    Shared ReadOnly ExplorerLog As String = Server & "/explorer.log"
    ''' <summary>
    ''' Dialog results are handed out in order to the modal boxes the poll finds, and once the queue
    ''' is empty every further box gets OK.
    ''' </summary>
    ReadOnly Answers As New Queue(Of DialogResult)
    ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' The timer can see one open box on several ticks before it closes, so this set makes sure
    ''' each box is recorded and answered only once.
    ''' </summary>
    ReadOnly Answered As New HashSet(Of Form)
    ''' <summary>
    ''' WithEvents lets Handles bind the Tick handler to whichever Timer Show assigns here.
    ''' </summary>
    WithEvents MessageBoxPoll As Timer
    Private Tool As Form15

    ''' <summary>
    ''' Runs once, before the first test instance is made.
    ''' </summary>
    Shared Sub New()
        ' Under Mono c:\ is a folder of the working folder, so the tests work in the server's; an
        ' explorer.exe ahead of the stand-in's notes which folder it was shown, and what it held then.
        Directory.SetCurrentDirectory(Server)
        Directory.CreateDirectory(Server & "/spy")
        ' The script writes to a .part file and then renames it, so a wait on ExplorerLog existing
        ' never reads a half-written log; line one is the folder argument and the rest is its
        ' listing.
        File.WriteAllText(Server & "/spy/explorer.exe", "#!/bin/sh" & vbLf & "{ echo ""$1""; ls ""$1""; } > " & ExplorerLog & ".part; mv " & ExplorerLog & ".part " & ExplorerLog & vbLf)
        ' The script has to be executable before any PATH lookup can find it, so this waits for
        ' chmod to finish.
        Process.Start("chmod", "+x " & Server & "/spy/explorer.exe").WaitForExit()
        ' Prepending the spy folder means its explorer.exe is found before any other on the PATH.
        Environment.SetEnvironmentVariable("PATH", Server & "/spy:" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before every test: it stops any
    ''' session an earlier test left and clears desktop files and the explorer log, so cab and log
    ''' checks see only this test's output.
    ''' </summary>
    Sub New()
        If File.Exists(Session) Then Run(Tracelog, "-stop Forefront_UAG")
        For Each leftOver In Directory.GetFiles(Desktop).Append(ExplorerLog)
            File.Delete(leftOver)
        Next
    End Sub

    ''' <summary>
    ''' Both fields stay Nothing until Show runs.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        MessageBoxPoll?.Dispose()
        Tool?.Dispose()
    End Sub

    ''' <summary>
    ''' Shows a new Form15, as the program's start does; with a session left running, returns once
    ''' the form's load has stopped it.
    ''' </summary>
    Private Function Show(Optional sessionLeftRunning As Boolean = True) As Form15
        ' Starts a session that writes the trace file, so the form's load finds one running.
        If sessionLeftRunning Then Run(Tracelog, "-start Forefront_UAG -f C:/Windows/debug/Forefront_UAG.bin")
        ' The timer is running before the form exists, so boxes raised while the form loads are
        ' answered; a Windows Forms timer still ticks inside a modal box's message loop.
        MessageBoxPoll = New Timer With {.Interval = 50, .Enabled = True}
        Tool = New Form15()
        Tool.Show()
        ' Waits, up to WaitFor's limit, for the load to remove the session file.
        If sessionLeftRunning Then WaitFor(Function() Not File.Exists(Session))
        Return Tool
    End Function

    Private Sub MessageBoxPoll_Tick(sender As Object, e As EventArgs) Handles MessageBoxPoll.Tick
        ' Only modal forms count as boxes, and Answered.Add returns False for ones already seen,
        ' so the filter both selects and marks them; ToList copies first because answering closes
        ' a box and changes OpenForms.
        For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal AndAlso Answered.Add(f)).ToList()
            ' The text is read by reflection from the private msgbox_text field; if the box type
            ' has no such field, GetField returns Nothing and the call throws.
            Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            ' Setting DialogResult on a modal form closes it with that result.
            box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    ''' <summary>
    ''' Start Trace, then waits until the batch has enabled the last provider.
    ''' </summary>
    Private Sub StartTrace()
        Tool.Trace.PerformClick()
        ' The click only launches the batch, so this polls the trace file until that GUID text
        ' appears in it.
        WaitFor(Function() File.Exists(TraceFile) AndAlso File.ReadAllText(TraceFile).Contains("CF2F68FE-39B9-452a-8097-80BFF622DF7C"))
    End Sub

    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        ' Twenty seconds; after that, Assert.True fails the test with "timed out".
        Dim deadline = Date.Now.AddSeconds(20)
        Do Until condition()
            Assert.True(Date.Now < deadline, "timed out")
            ' Pumps messages so the poll timer and form events run while this loop holds the UI
            ' thread.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Function Run(program As String, arguments As String) As String
        Dim started = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' All output is read before WaitForExit, because a full output pipe would otherwise leave
        ' both processes waiting on each other.
        Dim output = started.StandardOutput.ReadToEnd()
        started.WaitForExit()
        Return output
    End Function

    Private Shared Function CabOnDesktop() As String
        ' SingleOrDefault gives Nothing when there is no cab and throws when there is more than
        ' one, which is why the constructor clears the desktop.
        Return Directory.GetFiles(Desktop, "*.cab").SingleOrDefault()
    End Function

    <Fact>
    Public Sub StartOffAServerSaysSoAndEnds()
        ' The key is opened writable so InstallPath can be removed; Finally puts it back so later
        ' tests still find a server.
        Using key = Registry.LocalMachine.OpenSubKey("SOFTWARE\WhaleCom\e-Gap\Configuration", True)
            Dim installPath = key.GetValue("InstallPath")
            key.DeleteValue("InstallPath")
            Try
                ' Under Mono, Show goes on after the load has ended the program, and meets the
                ' disposed form.
                Record.Exception(Function() Show(sessionLeftRunning:=False))
            Finally
                key.SetValue("InstallPath", installPath)
            End Try
        End Using
        Assert.Equal({"Please run this program only on a UAG server!"}, Messages)
        Assert.True(Tool.IsDisposed)
    End Sub

    <Fact>
    Public Sub AboutShowsTheToolAndItsAuthor()
        Show().About.PerformClick()
        Assert.Equal({"UAG Trace Tool (c) 2012 By WellaVik"}, Messages)
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        Show().ExitProggie.PerformClick()
        Assert.True(Tool.IsDisposed)
        ' Exit leaves no form open, the hidden Form15 included.
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub StartOnTheServerStopsTheLeftSessionTurnsAspTracingOffAndHides()
        ' Tracing starts switched on, so the load switching it off can be seen.
        File.WriteAllText(TraceInc, "trace_on = true")
        Show()
        ' Stopping the session appends this line to the trace file.
        Assert.EndsWith("session Forefront_UAG stopped", File.ReadAllText(TraceFile).TrimEnd())
        Assert.Equal("trace_on = false", File.ReadAllText(TraceInc).Trim())
        Assert.True(Tool.NotifyIcon1.Visible)
        Assert.Equal({"Start Trace", "Enable ASP Tracing", "About", "Exit"}, Tool.NotifyIcon1.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(item) item.Text))
        ' The form hides itself some time after it is shown, so this waits rather than checking at
        ' once.
        WaitFor(Function() Not Tool.Visible)
    End Sub

    <Fact>
    Public Sub StartWithNoSessionRunningAndAspTracingOffLeavesBothSo()
        File.WriteAllText(TraceInc, "trace_on = false")
        Show(sessionLeftRunning:=False)
        Assert.Empty(Messages)
        ' With nothing to stop, no session file appears and no box is shown.
        Assert.False(File.Exists(Session))
        Assert.Equal("trace_on = false", File.ReadAllText(TraceInc).Trim())
    End Sub

    <Fact>
    Public Sub AspTracingTurnsOnAndOffFromTheMenu()
        File.WriteAllText(TraceInc, "trace_on = false")
        Show().Internalsite.PerformClick()
        Assert.Equal("Disable ASP Tracing", Tool.Internalsite.Text)
        Assert.Equal("trace_on = true", File.ReadAllText(TraceInc).Trim())
        Tool.Internalsite.PerformClick()
        Assert.Equal("Enable ASP Tracing", Tool.Internalsite.Text)
        Assert.Equal("trace_on = false", File.ReadAllText(TraceInc).Trim())
    End Sub

    <Fact>
    Public Sub WithoutTraceIncStartAndAspTracingSaySoAndTheMenuKeepsItsState()
        File.Delete(TraceInc)
        Try
            ' Finally restores trace.inc for later tests even if the click throws.
            Show().Internalsite.PerformClick()
        Finally
            File.WriteAllText(TraceInc, "trace_on = false")
        End Try
        Assert.Equal(2, Messages.Count)
        Assert.All(Messages, Sub(message) Assert.Contains("trace.inc", message))
        Assert.Equal("Enable ASP Tracing", Tool.Internalsite.Text)
        ' The missing file is reported but ends nothing.
        Assert.False(Tool.IsDisposed)
    End Sub

    <Fact>
    Public Sub StartTraceWritesTheBatchWhoseSessionListsEachProvider()
        Show()
        StartTrace()
        Assert.Equal("Stop Trace", Tool.Trace.Text)
        Assert.Equal("Trace Running", Tool.NotifyIcon1.Text)
        Dim batch = File.ReadAllLines(Server & "/Temp/TraceOn.bat")
        Assert.StartsWith("set TRACE_FORMAT_SEARCH_PATH=", batch(0))
        Assert.StartsWith("set TRACE_FORMAT_PREFIX=", batch(1))
        Assert.Contains(" -start Forefront_UAG ", batch(2))
        ' Every line after the first three enables one provider with flags 31, its GUID after '#'.
        Assert.All(batch.Skip(3), Sub(line) Assert.Contains(" -enable Forefront_UAG -flags 31 -guid #", line))
        Dim providers = File.ReadAllLines(TraceFile).Where(Function(line) line.StartsWith("provider ")).Select(Function(line) line.Split(" "c)(1))
        ' Each batch line from the third on is cut after its first '#', empty remainders are
        ' dropped, and what is left must equal, in order, the provider lines of the trace file.
        Assert.Equal(batch.Skip(2).Select(Function(line) line.Substring(line.IndexOf("#") + 1)).Where(Function(guid) guid <> ""), providers)
    End Sub

    <Fact>
    Public Sub StopTraceStopsTheSessionAndPacksTheTraceIntoACabOnTheDesktop()
        Show()
        StartTrace()
        ' Yes answers the question about creating the cab.
        Answers.Enqueue(DialogResult.Yes)
        Tool.Trace.PerformClick()
        Assert.Equal("Start Trace", Tool.Trace.Text)
        Assert.Equal("Trace Stopped", Tool.NotifyIcon1.Text)
        ' The cab appears some time after the click, so this waits until gcab -t lists the trace
        ' file inside it and explorer has logged.
        WaitFor(Function() File.Exists(ExplorerLog) AndAlso CabOnDesktop() IsNot Nothing AndAlso Run("gcab", "-t """ & CabOnDesktop() & """").Contains("forefront_UAG.bin"))
        Dim cabName = Path.GetFileName(CabOnDesktop())
        Assert.StartsWith("UAG_Trace_" & Environment.MachineName & "_", cabName)
        Assert.DoesNotContain(":", cabName)
        ' The form joins desktop and name with a backslash, so under Mono the expected text mixes
        ' separators.
        Assert.Equal({"Create CAB file " & Desktop & "\" & cabName & " on your desktop?"}, Messages)
        Assert.Equal(Desktop, File.ReadAllLines(ExplorerLog)(0))
        WaitFor(Function() Not File.Exists(Session))
    End Sub

    <Fact>
    Public Sub StopTraceAsksFirstForALargeTraceAndPacksItBeforeExplorerOpens()
        Show()
        StartTrace()
        Using trace = File.OpenWrite(TraceFile)
            ' An 11,000,000-byte trace file makes the form ask before compressing, and the test
            ' expects that to read as 11 MB.
            trace.SetLength(11000000)
        End Using
        Answers.Enqueue(DialogResult.Yes)
        ' Answers go to boxes in the order they appear, and the size question comes second.
        Answers.Enqueue(DialogResult.Yes)
        Tool.Trace.PerformClick()
        Assert.Equal("The trace file appears to be large (11 MB), so the compression operation may take time. Proceed?", Messages(1))
        ' There is no wait here: the cab is expected to be complete once the click returns.
        Assert.Contains("forefront_UAG.bin", Run("gcab", "-t """ & CabOnDesktop() & """"))
        WaitFor(Function() File.Exists(ExplorerLog))
        ' Explorer's listing of the desktop names the cab, so the cab existed before explorer ran.
        Assert.Contains(Path.GetFileName(CabOnDesktop()), File.ReadAllLines(ExplorerLog))
    End Sub

    <Fact>
    Public Sub StopTraceWithoutACabOffersTheTraceFolder()
        Show()
        StartTrace()
        ' No declines the cab, and Yes accepts opening the folder.
        Answers.Enqueue(DialogResult.No)
        Answers.Enqueue(DialogResult.Yes)
        Tool.Trace.PerformClick()
        Assert.Equal("The trace file is ForefrontUAG.BIN in c:\windows\debug. Open folder?", Messages(1))
        WaitFor(Function() File.Exists(ExplorerLog))
        ' Mono's Process.Start drops the backslashes of the folder it hands on.
        Assert.Equal("c:windowsdebug", File.ReadAllLines(ExplorerLog)(0).Replace("\", ""))
        Assert.Null(CabOnDesktop())
    End Sub

    <Fact>
    Public Sub StopTraceWhenNoTraceFileWasMadeSaysSoAndPacksNothing()
        Dim debugFolder = Path.GetDirectoryName(TraceFile)
        ' With the debug folder moved away the session cannot write its trace file; Finally moves
        ' it back.
        Directory.Move(debugFolder, debugFolder & ".kept")
        Try
            ' No session was left, so the first click starts one and the wait confirms it.
            Show(sessionLeftRunning:=False).Trace.PerformClick()
            WaitFor(Function() File.Exists(Session))
            Answers.Enqueue(DialogResult.Yes)
            Tool.Trace.PerformClick()
        Finally
            Directory.Move(debugFolder & ".kept", debugFolder)
        End Try
        Assert.Equal("The trace file c:\windows\debug\forefront_UAG.bin was not found.", Messages(1))
        Assert.Null(CabOnDesktop())
        ' Without a trace file, explorer is never started.
        Assert.False(File.Exists(ExplorerLog))
    End Sub
End Class
