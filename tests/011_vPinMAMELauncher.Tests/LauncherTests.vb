''' <summary>
''' Runs the launcher as a separate process with quoted argument lists, then checks two logs:
''' controller.log, written by the controller stub that VPINMAME_STUB_SECONDS and VPINMAME_STUB_LOG
''' set up, and b2s-stub.log, written by the backglass program copied into Work. The constructor
''' sets both variables before any launch, so each launcher it starts inherits them. Dispose kills
''' any backglass process still running and then deletes Work. One test calls Form1.Main on its own
''' STA thread instead, to keep backglass-only mode open until its window is closed.
''' </summary>
Public Class LauncherTests
    Implements IDisposable

    Private ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "vpm-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly LogFile As String = Path.Combine(Work, "controller.log")

    Public Sub New()
        Directory.CreateDirectory(Work)
        File.Copy(Path.Combine(Bin, "B2SBackglassServerEXE.exe"), Path.Combine(Work, "B2SBackglassServerEXE.exe"))
        ' Shell waits for chmod to end, so the copy can be run before any test starts the
        ' launcher.
        Shell("chmod +x """ & Path.Combine(Work, "B2SBackglassServerEXE.exe") & """", AppWinStyle.Hide, True)
        Environment.SetEnvironmentVariable("VPINMAME_STUB_SECONDS", "1")
        Environment.SetEnvironmentVariable("VPINMAME_STUB_LOG", LogFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each proc In Process.GetProcessesByName("B2SBackglassServerEXE")
            proc.Kill()
        Next
        Directory.Delete(Work, True)
    End Sub

    ' Runs the launcher as its user does, in its own process.
    Private Function Launch(ParamArray Args() As String) As String
        ' Each argument is quoted, so "Attack From Mars.vpx" reaches the launcher as one argument;
        ' an argument holding a quote is not supported.
        Dim Start As New ProcessStartInfo(Path.Combine(Bin, "vPinMAMELauncher.exe"), String.Join(" ", Array.ConvertAll(Args, Function(a) """" & a & """")))
        Start.UseShellExecute = False
        Using Launcher = Process.Start(Start)
            Assert.True(Launcher.WaitForExit(30000), "the launcher did not end")
        End Using
        ' No log means no game ran, as with fewer than four arguments.
        Return If(File.Exists(LogFile), File.ReadAllText(LogFile), "")
    End Function

    Private Function BackglassLog() As String
        Dim LogPath As String = Path.Combine(Work, "b2s-stub.log")
        ' Polls up to 100 times 50 ms, five seconds, then returns "", so a test that expects no
        ' backglass waits the whole time.
        For i = 1 To 100
            If File.Exists(LogPath) Then Return File.ReadAllText(LogPath)
            Thread.Sleep(50)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub RomRunsWithItsSwitchesHeldUntilItEnds()
        Dim Log As String = Launch("dw_l2", "10", "20", "True")
        Assert.Contains("Run dw_l2 hWnd=0 Hidden=True dmd_pos_x=10 dmd_pos_y=20", Log)
        Assert.Contains("held=22,82", Log)
        Assert.Equal("", BackglassLog())
    End Sub

    <Fact>
    Public Sub CwRomDoesNotHoldTheStartSwitch()
        Dim Log As String = Launch("cw_101", "0", "0", "False")
        Assert.Contains("Run cw_101 hWnd=0 Hidden=False", Log)
        Assert.DoesNotContain("Switch 22", Log)
    End Sub

    <Fact>
    Public Sub RealDmdSizeSetsTheDmdTo128By32()
        Dim Log As String = Launch("afm_113b", "1", "2", "False", "-realdmdsize")
        ' The fifth argument -realdmdsize adds a 128 by 32 size to the given position.
        Assert.Contains("dmd_height=32 dmd_pos_x=1 dmd_pos_y=2 dmd_width=128", Log)
    End Sub

    <Fact>
    Public Sub RomWithTableStartsItsBackglass()
        Dim Log As String = Launch("afm_113b", "1", "2", "False", "Attack From Mars.vpx", Work)
        Assert.Contains("Run afm_113b", Log)
        Assert.Equal("Backglass ""Attack From Mars"" """"" & vbLf, BackglassLog())
    End Sub

    <Fact>
    Public Sub FewerThanFourArgumentsDoNothing()
        Assert.Equal("", Launch("afm_113b", "1", "2"))
    End Sub

    <Fact>
    Public Sub BackglassAloneStaysUntilTheWindowIsClosed()
        ' Windows Forms needs an STA thread. The empty first argument names no ROM, and the run
        ' takes the backglass-only mode checked below.
        Dim Runner As New Thread(Sub() vPinMAMELauncher.Form1.Main({"", "1", "2", "True", "Attack From Mars.vpx", Work}))
        Runner.SetApartmentState(ApartmentState.STA)
        Runner.Start()
        Assert.StartsWith("Backglass ""Attack From Mars""", BackglassLog())
        Assert.False(Runner.Join(1000), "backglass-only mode ended before its window was closed")
        Assert.Single(Process.GetProcessesByName("B2SBackglassServerEXE"))

        Dim Window As Form = Application.OpenForms(0)
        ' The window belongs to Runner's thread, so Close is posted to that thread with
        ' BeginInvoke.
        Window.BeginInvoke(New MethodInvoker(AddressOf Window.Close))
        Assert.True(Runner.Join(10000), "the launcher did not end when its window was closed")
        Assert.Empty(Process.GetProcessesByName("B2SBackglassServerEXE"))
        Assert.False(File.Exists(LogFile), "no game runs in backglass-only mode")
    End Sub
End Class
