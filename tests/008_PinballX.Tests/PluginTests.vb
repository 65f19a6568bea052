' The board stand-ins take their counts from the process's environment and print to the console,
' and LED.ini sits beside the plug-in: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PluginTests
    Implements IDisposable

    ''' <summary>
    ''' The folder the plug-in assembly was loaded from; LED.ini is looked up there.
    ''' </summary>
    Private ReadOnly Dir As String = Path.GetDirectoryName(GetType(Plugin).Assembly.Location)
    Private ReadOnly IniFile As String = Path.Combine(Dir, "LED.ini")
    ''' <summary>
    ''' Collects everything the plug-in and the boards print, so Played can search it.
    ''' </summary>
    Private ReadOnly Out As New StringWriter
    Private ReadOnly SavedOut As TextWriter = Console.Out

    Public Sub New()
        ' A new instance is made for every test, so each test starts without LED.ini.
        File.Delete(IniFile)
        ' The wrapper keeps writes from the plug-in's threads from interleaving while the test
        ' reads the log.
        Console.SetOut(TextWriter.Synchronized(Out))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(SavedOut)
        ' The board counts are cleared so the next test sets its own through Boards.
        Environment.SetEnvironmentVariable("LEDWIZ_BOARDS", Nothing)
        Environment.SetEnvironmentVariable("PACDRIVE_BOARDS", Nothing)
    End Sub

    ''' <summary>
    ''' For example, Boards(1, 0) means one LED-Wiz and no PacDrive.
    ''' </summary>
    Private Shared Sub Boards(ByVal LedWiz As Integer, ByVal PacDrive As Integer)
        Environment.SetEnvironmentVariable("LEDWIZ_BOARDS", LedWiz.ToString)
        Environment.SetEnvironmentVariable("PACDRIVE_BOARDS", PacDrive.ToString)
    End Sub

    ''' <summary>Sections as "Name|CMD|Device|Ports|Wait", written with CRLF as the reader wants.</summary>
    Private Sub WriteIni(ParamArray Sections() As String)
        Dim Lines As New List(Of String)
        For Each Section In Sections
            ' Fields are taken by position, so an empty field writes an empty value:
            ' "Commands_Select_1|2|0||0" gives "Ports=" with nothing after it.
            Dim v() As String = Section.Split("|"c)
            Lines.AddRange({"[" & v(0) & "]", "CMD=" & v(1), "Device=" & v(2), "Ports=" & v(3), "Wait=" & v(4)})
        Next
        File.WriteAllText(IniFile, String.Join(vbCrLf, Lines) & vbCrLf)
    End Sub

    ''' <summary>Waits until the boards' log shows Text after position From; returns the position after it.</summary>
    Private Function Played(ByVal Text As String, ByVal From As Integer) As Integer
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do
            Dim Log As String
            SyncLock Console.Out
                Log = Out.ToString()
            End SyncLock
            ' The search starts at From, so a line seen earlier cannot match again. Chaining the
            ' returned positions therefore checks the order of steps, not just their presence.
            Dim i As Integer = Log.IndexOf(Text, From)
            If i >= 0 Then Return i + Text.Length
            ' After 5 seconds the test fails and shows the whole log.
            If Clock.ElapsedMilliseconds > 5000 Then Assert.True(False, "not played after " & From & ": " & Text & vbLf & Log)
            Thread.Sleep(10)
        Loop
    End Function

    ''' <summary>
    ''' Builds the expected line for device 0: 32 characters with "1" at each listed port. Ports(0,
    ''' 1) gives "11" followed by 30 zeros, and Ports() gives all zeros.
    ''' </summary>
    Private Shared Function Ports(ByVal ParamArray On_() As Integer) As String
        Dim s(31) As Char
        For i As Integer = 0 To 31
            s(i) = If(Array.IndexOf(On_, i) >= 0, "1"c, "0"c)
        Next
        Return "LEDWiz device 0 ports " & New String(s)
    End Function

    <Fact>
    Public Sub HostEventsPlayTheSequencesOfLEDIni()
        ' Each sequence starts with all ports off, so its own lights tell it apart.
        WriteIni("Commands_Select_1|2|0||0", "Commands_Select_2|0|0|0|30", "Commands_Select_3|1|0|0|30", "Commands_Select_4|4|0||0",
                 "Commands_Select_Attract_1|2|0||0", "Commands_Select_Attract_2|0|0|5|30", "Commands_Select_Attract_3|1|0|5|30", "Commands_Select_Attract_4|4|0||0",
                 "Commands_Launch_1|2|0||0", "Commands_Launch_2|0|0|0;1|30", "Commands_Launch_3|2|0||0")
        Boards(1, 0)
        Dim Info As New Plugin.PlugInInfo_1 With {.System = "Visual Pinball", .SystemName = "Visual Pinball", .TableFile = "Attack.vpx", .Parameters = "-play"}
        ' The info block is marshalled to unmanaged memory so every event receives a pointer, and
        ' it is freed at the end.
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(Info))
        Marshal.StructureToPtr(Info, InfoPtr, False)
        Dim p As New Plugin

        Assert.True(p.Initialize(InfoPtr))
        p.Event_GameSelect(InfoPtr)
        Dim At As Integer = Played(Ports(0), 0)
        At = Played(Ports(), At)
        ' Port 0 lit a second time, after the all-off line, shows that the CMD 4 step started the
        ' select sequence over.
        At = Played(Ports(0), At)
        Dim Keys(255) As Boolean
        ' An input event with no keys pressed returns False.
        Assert.False(p.Event_Input(Keys, New Boolean(31) {}, 0))

        ' While the screensaver state is 1, selecting a game plays the Attract sections, which
        ' light port 5.
        Assert.True(p.Event_ScreenSaver(1))
        p.Event_GameSelect(InfoPtr)
        At = Played(Ports(5), At)
        At = Played(Ports(5), At)
        ' After state 2 the normal select sequence, port 0, shows again.
        Assert.True(p.Event_ScreenSaver(2))
        At = Played(Ports(0), At)

        ' The launch lights ports 0 and 1, then turns everything off. The LED-Wiz is shut down
        ' while the game runs and is initialized again with one board on exit.
        Assert.True(p.Event_GameRun(InfoPtr))
        At = Played(Ports(0, 1), At)
        At = Played(Ports(), At)
        Assert.Equal("-play", p.Event_Parameters(InfoPtr))
        At = Played("LEDWiz shut down", At)
        p.Event_GameExit(InfoPtr)
        At = Played("LEDWiz initialized, 1 board(s)", At)
        At = Played(Ports(0), At)
        p.Event_App_Exit()
        Played("LEDWiz shut down", At)
        p.Dispose()
        Marshal.FreeHGlobal(InfoPtr)
    End Sub

    <Fact>
    Public Sub WithNoBoardInitializeFails()
        WriteIni("Commands_Select_1|0|0|0|30")
        Boards(0, 0)
        ' A default info block is enough, because with no boards Initialize must return False.
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(Plugin.PlugInInfo_1)))
        Marshal.StructureToPtr(New Plugin.PlugInInfo_1, InfoPtr, False)
        Assert.False(New Plugin().Initialize(InfoPtr))
        Marshal.FreeHGlobal(InfoPtr)
    End Sub

    ''' <summary>
    ''' Bad CMD and unknown device skip a section, numbers may be skipped, and with a PacDrive the
    ''' port limit is 15 for every device.
    ''' </summary>
    <Theory>
    <InlineData(1, 0, "0:0,7,20")>
    <InlineData(2, 1, "1:2 0:0,7")>
    Public Sub LoadINISkipsBadSectionsAndLimitsPorts(ByVal LedWiz As Integer, ByVal PacDrive As Integer, ByVal Expected As String)
        ' With one LED-Wiz only Select_5 survives, as "0:0,7,20". With two LED-Wiz and a PacDrive,
        ' Select_3 on device 1 is kept, and Select_5 loses 20 to the port limit of 15, giving "1:2
        ' 0:0,7". CMD 7 and device 3 are dropped in both cases, and "x" is never a port.
        WriteIni("Commands_Select_1|7|0|1|0", "Commands_Select_2|0|3|2|0", "Commands_Select_3|1|1|2|0",
                 "Commands_Select_5|0|0|0;7;20;x|5")
        Boards(LedWiz, PacDrive)
        Dim p As New Plugin
        Assert.True(p.Load())
        Dim Got As New List(Of String)
        For Each c In p.Commands_Select
            Got.Add(c.Device & ":" & String.Join(",", c.Ports))
        Next
        Assert.Equal(Expected, String.Join(" ", Got))
    End Sub

    <Fact>
    Public Sub AKeyMissingFromASectionIsNotReadFromTheNext()
        File.WriteAllText(IniFile, String.Join(vbCrLf, {"[Commands_Select_1]", "CMD=0", "Device=0", "Ports=0",
                                                         "[Commands_Select_2]", "Wait=500", "CMD=1", "Device=0", "Ports=0", ""}))
        Boards(1, 0)
        Dim p As New Plugin
        Assert.True(p.Load())
        ' Section 1 has no Wait and must read as 0. Section 2's Wait comes before its CMD and must
        ' still read as 500.
        Assert.Equal({0, 500}, p.Commands_Select.Select(Function(c) c.Wait))
    End Sub

    <Fact>
    Public Sub AKeyMissingFromASectionIsWrittenIntoIt()
        File.WriteAllText(IniFile, String.Join(vbCrLf, {"[Commands_Select_1]", "CMD=0", "[Commands_Select_2]", "Wait=500", ""}))
        Dim Ini As New inireadernet(IniFile)
        ' The key is added inside its own section, and Select_2's 500 survives the flush.
        Assert.True(Ini.Write("Commands_Select_1", "Wait", 300))
        Ini.Flush()
        Dim Saved As New inireadernet(IniFile)
        Assert.Equal({300, 500}, {Saved.ReadInteger("Commands_Select_1", "Wait"), Saved.ReadInteger("Commands_Select_2", "Wait")})
    End Sub

    <Fact>
    Public Sub WritingInLowMemoryModeKeepsTheRestOfTheFile()
        WriteIni("Commands_Select_1|0|0|0|300")
        Dim Ini As New inireadernet(IniFile, True)
        ' Writing a new section must keep Select_1's Wait of 300 in the rewritten file.
        Assert.True(Ini.Write("Commands_Launch_1", "CMD", 2))
        Ini.Flush()
        Dim Saved As New inireadernet(IniFile)
        Assert.Equal({300, 2}, {Saved.ReadInteger("Commands_Select_1", "Wait"), Saved.ReadInteger("Commands_Launch_1", "CMD")})
    End Sub

    Private Shared Function Rows(ByVal f As Configuration) As List(Of UC_CMD)
        ' Cast throws unless Panel1 holds only UC_CMD rows.
        Return f.Controls("Panel1").Controls.Cast(Of UC_CMD).ToList()
    End Function

    Private Shared Function Row(ByVal uc As UC_CMD, ByVal Name As String) As Control
        Return uc.Controls(Name)
    End Function

    Private Function Open(ByVal p As Plugin) As Configuration
        ' As Configure does, without the modal loop.
        p.Ini = New inireadernet(IniFile)
        Dim f As New Configuration(p)
        f.Show()
        Return f
    End Function

    <Fact>
    Public Sub SettingsWindowSavesRowsAndDeletedRowsStayGone()
        Dim p As New Plugin
        Dim f As Configuration = Open(p)
        For i As Integer = 1 To 3
            ' Three clicks give three rows, saved as Commands_Select_1 to _3.
            DirectCast(f.Controls("CMDAddCMD"), Button).PerformClick()
        Next
        Dim r As List(Of UC_CMD) = Rows(f)
        Dim Picker As New PortPicker(p, Row(r(0), "txtPorts"))
        Picker.Show()
        Dim List As CheckedListBox = Picker.Controls("CheckedListBox1")
        ' Items 1 and 4 are stored as "1;4". Row 1's typed "2 5" saves the same way, which is why
        ' both rows show "2 5" when reopened.
        List.SetItemChecked(1, True)
        List.SetItemChecked(4, True)
        DirectCast(Picker.Controls("CMDOK"), Button).PerformClick()
        Row(r(0), "txtWait").Text = "300"
        DirectCast(Row(r(1), "DropAction"), ComboBox).SelectedIndex = 1
        Row(r(1), "txtPorts").Text = "2 5"
        DirectCast(Row(r(2), "DropAction"), ComboBox).SelectedIndex = 4
        ' Closing the window is what writes the rows to LED.ini.
        f.Close()

        Dim Saved As New inireadernet(IniFile)
        Assert.Equal("1;4", Saved.ReadString("Commands_Select_1", "Ports"))
        Assert.Equal(300, Saved.ReadInteger("Commands_Select_1", "Wait"))
        Assert.Equal(1, Saved.ReadInteger("Commands_Select_2", "CMD"))
        Assert.Equal(4, Saved.ReadInteger("Commands_Select_3", "CMD"))

        f = Open(p)
        r = Rows(f)
        Assert.Equal({"2 5", "2 5", ""}, r.Select(Function(uc) Row(uc, "txtPorts").Text))
        DirectCast(Row(r(1), "CmdDelete"), Button).PerformClick()
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        ' The row disappears only while messages are pumped, so the loop runs DoEvents until the
        ' count drops or 5 seconds pass.
        While Rows(f).Count = 3 AndAlso Clock.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        f.Close()

        f = Open(p)
        ' Only the first and third rows are left, and reopening does not bring the deleted row
        ' back.
        Assert.Equal({0, 4}, Rows(f).Select(Function(uc) DirectCast(Row(uc, "DropAction"), ComboBox).SelectedIndex))
        f.Close()
        Boards(1, 0)
        Assert.True(p.Load())
        ' CMD 0 loads as Led_On and CMD 4 as _Loop.
        Assert.Equal("Led_On _Loop", String.Join(" ", p.Commands_Select.Select(Function(c) c.CMD.ToString)))
    End Sub

    ''' <summary>Notes whether the test thread was still running when the LED-Wiz was shut down.</summary>
    Private Class ShutdownWatch
        Inherits StringWriter
        Public Plugin As Plugin
        Public ThreadRan As Boolean
        Public Overrides Sub WriteLine(ByVal value As String)
            ' The check runs on the shutdown line itself, so it sees the thread's state at the
            ' very moment the board is shut down.
            If value.EndsWith("LEDWiz shut down") AndAlso Plugin._Thread IsNot Nothing AndAlso Plugin._Thread.IsAlive Then ThreadRan = True
            MyBase.WriteLine(value)
        End Sub
    End Class

    <Fact>
    Public Sub StoppingATestEndsItsThreadBeforeTheBoardsShutDown()
        ' A CMD 4 step with no wait makes the test sequence repeat until it is stopped.
        WriteIni("Commands_Select_1|0|0|0|0", "Commands_Select_2|4|0||0")
        Boards(1, 0)
        Dim p As New Plugin
        Dim Watch As New ShutdownWatch With {.Plugin = p}
        Console.SetOut(TextWriter.Synchronized(Watch))
        Dim f As Configuration = Open(p)
        Dim Test As Button = f.Controls("CmdTest")
        ' The first click starts the test thread and the second stops it, before Close shuts the
        ' boards down.
        Test.PerformClick()
        Test.PerformClick()
        f.Close()
        Assert.False(Watch.ThreadRan, "a board was shut down while the test thread still drove it")
    End Sub

End Class
