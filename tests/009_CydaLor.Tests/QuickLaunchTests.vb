' The plug-in keeps its settings in Plugins\QuickLaunch\Settings.xml beside the host (here the
' test runner) in one Shared document: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test writes Settings.xml and drives the plug-in through host events or its Config window.
''' It then checks the lines the logging program appended to ProgramLog and the lastrun values saved
''' back. xUnit builds a fresh instance for each test, so each test gets its own Programs folder.
''' </summary>
Public Class QuickLaunchTests
    Implements IDisposable

    Private ReadOnly Settings As String = Path.Combine(Application.StartupPath, "Plugins", "QuickLaunch", "Settings.xml")
    ' The plug-in lowercases each program's path, so the programs sit in a lowercase folder.
    Private ReadOnly Programs As String = Path.Combine(Path.GetTempPath(), "ql009-" & Guid.NewGuid.ToString("n"))
    Private ReadOnly Program As String = Path.Combine(Programs, "logargs.sh")
    ''' <summary>
    ''' The copied script appends one line here for each run; Logged polls this file, and a test
    ''' that expects no run checks that it was never created.
    ''' </summary>
    Private ReadOnly ProgramLog As String = Path.Combine(Programs, "logargs.log")

    Public Sub New()
        ' File.WriteAllText creates no folders, so Plugins\QuickLaunch must exist before
        ' WriteSettings runs.
        Directory.CreateDirectory(Path.GetDirectoryName(Settings))
        Directory.CreateDirectory(Programs)
        ' The script comes from stubs\QuickLaunch at the repository root, which RepoDir finds from
        ' this source file's path.
        File.Copy(Path.Combine(RepoDir(), "stubs", "QuickLaunch", "logargs.sh"), Program)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Beside the test runner: leave nothing behind there.
        Directory.Delete(Path.GetDirectoryName(Settings), True)
        ' The non-recursive Delete throws an IOException while Plugins\ still holds anything, and
        ' that case is ignored.
        Try
            ' Plugins\ itself only when empty: another plug-in's tests may be using it.
            Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(Settings)))
        Catch ex As IOException
        End Try
        Directory.Delete(Programs, True)
    End Sub

    Private Shared Function RepoDir(<System.Runtime.CompilerServices.CallerFilePath> Optional ByVal Me_ As String = "") As String
        ' CallerFilePath fills Me_ with this source file's path at compile time; two levels above
        ' its folder is the repository root, so root\tests\009_CydaLor.Tests\QuickLaunchTests.vb
        ' gives root.
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Me_), "..", ".."))
    End Function

    ''' <summary>Switches as "Name|Type|Command[|Last run]", all starting the logging program.</summary>
    Private Sub WriteSettings(ByVal System_Name As String, ParamArray Switches() As String)
        ' Values go into the XML unescaped, so names, commands and the program path must hold no
        ' quotes, ampersands or angle brackets.
        Dim Xml As String = "<quicklaunch_pbx><settings><xml_ver>1.1</xml_ver></settings><system name=""" & System_Name & """>"
        For Each Switch In Switches
            ' Each switch splits on "|" into name, type, command and an optional last run, so a
            ' command cannot contain "|"; "After|1|after [tablepath]" writes no lastrun element.
            Dim v() As String = Switch.Split("|"c)
            Xml &= "<switch name=""" & v(0) & """><exepath>" & Program & "</exepath><command>" & v(2) & "</command><type>" & v(1) & "</type>" & If(v.Length > 3, "<lastrun>" & v(3) & "</lastrun>", "") & "</switch>"
        Next
        File.WriteAllText(Settings, Xml & "</system></quicklaunch_pbx>")
    End Sub

    ''' <summary>Waits until the programs have logged Count calls, and returns them.</summary>
    Private Function Logged(ByVal Count As Integer) As String()
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do
            Dim Lines() As String = If(File.Exists(ProgramLog), File.ReadAllLines(ProgramLog), New String() {})
            If Lines.Length >= Count Then
                ' Drop the time; the stand-in then writes its name and each argument in [ ].
                Return Lines.Select(Function(l) l.Substring(l.IndexOf(" "c) + 1)).ToArray()
            End If
            ' Polls every 20 ms for up to 10 seconds, then fails with the number of calls that did
            ' arrive. Once Count lines exist it returns all of them, so callers index into the
            ' result or compare the whole array.
            If Clock.ElapsedMilliseconds > 10000 Then Assert.True(False, "the programs logged " & Lines.Length & " calls, not " & Count)
            Thread.Sleep(20)
        Loop
    End Function

    Private Function LastRun(ByVal System_Name As String, ByVal Switch As String) As String
        Dim Doc As New XmlDocument
        Doc.Load(Settings)
        ' Names are spliced into the XPath in single quotes and must not contain one. Nothing
        ' comes back while the switch has no lastrun element.
        Dim Node As XmlNode = Doc.SelectSingleNode("//system[@name='" & System_Name & "']/switch[@name='" & Switch & "']/lastrun")
        Return If(Node Is Nothing, Nothing, Node.InnerText)
    End Function

    <Fact>
    Public Sub HostEventsStartEachLaunchTypeAtItsEventAndSaveTheLastRun()
        ' Types 0, 2 and 1 start at Event_GameRun, Event_Parameters and Event_GameExit, as the
        ' checks below show. [systemname] becomes two arguments, [Visual] and [Pinball], because
        ' the space in it is not quoted.
        WriteSettings("Visual Pinball", "Before|0|before [TableFile] [systemname] [DisplayWidth]", "With|2|with [parameters]", "After|1|after [tablepath]")
        Dim Info As New PinballX.Plugin.PlugInInfo_1 With {.System = "Visual Pinball", .SystemName = "Visual Pinball",
            .TableFile = "Attack.vpx", .TablePath = "C:/Tables", .Parameters = "-play", .DisplayWidth = 1920}
        ' The plug-in takes the host's info as a pointer, so the structure is copied into
        ' unmanaged memory and freed at the end of the test.
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(Info))
        Marshal.StructureToPtr(Info, InfoPtr, False)
        Dim p As New PinballX.Plugin

        Assert.True(p.Initialize(InfoPtr))
        p.Event_GameSelect(InfoPtr)
        Assert.True(p.Event_ScreenSaver(1))
        Assert.True(p.Event_GameRun(InfoPtr))
        ' Comparing with a one-line array also proves that With and After have not started at game
        ' run.
        Assert.Equal({"logargs.sh [before] [Attack.vpx] [Visual] [Pinball] [1920]"}, Logged(1))
        Assert.Equal("-play", p.Event_Parameters(InfoPtr))
        Assert.Equal("logargs.sh [with] [-play]", Logged(2)(1))
        Assert.Null(LastRun("Visual Pinball", "After"))
        p.Event_GameExit(InfoPtr)
        Assert.Equal("logargs.sh [after] [C:/Tables]", Logged(3)(2))
        p.Event_App_Exit()
        p.Dispose()

        ' The wait lets any extra start after exit and dispose reach the log; the log must still
        ' hold exactly three lines.
        Thread.Sleep(300)
        Assert.Equal(3, File.ReadAllLines(ProgramLog).Length)
        For Each Switch In {"Before", "With", "After"}
            Assert.True(Date.TryParse(LastRun("Visual Pinball", Switch), New Date), Switch)
        Next
        Marshal.FreeHGlobal(InfoPtr)
    End Sub

    <Fact>
    Public Sub TableOfASystemWithoutProgramsStartsNothing()
        ' Only Future Pinball has a switch, while the table belongs to Visual Pinball, so no event
        ' starts a program and Other never gets a last run.
        WriteSettings("Future Pinball", "Other|0|other")
        Dim Info As New PinballX.Plugin.PlugInInfo_1 With {.SystemName = "Visual Pinball"}
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(Info))
        Marshal.StructureToPtr(Info, InfoPtr, False)
        Dim p As New PinballX.Plugin

        Assert.True(p.Initialize(InfoPtr))
        Assert.True(p.Event_GameRun(InfoPtr))
        p.Event_Parameters(InfoPtr)
        p.Event_GameExit(InfoPtr)

        Thread.Sleep(300)
        Assert.False(File.Exists(ProgramLog))
        Assert.Null(LastRun("Future Pinball", "Other"))
        Marshal.FreeHGlobal(InfoPtr)
    End Sub

    ''' <summary>Clicks Button of Window; Answer then fills and closes the dialog that the click opens.</summary>
    Private Shared Sub ClickAndAnswer(ByVal Window As Form, ByVal Button As String, ByVal Answer As Action(Of Form))
        ' PerformClick on a button that opens a modal dialog does not return until the dialog
        ' closes. This UI-thread timer ticks inside the dialog's message loop, and it is what
        ' answers the dialog.
        Dim Timer As New Windows.Forms.Timer With {.Interval = 50}
        Dim Fault As Exception = Nothing
        AddHandler Timer.Tick, Sub()
                                   ' The dialog is the first visible open form other than Window;
                                   ' until one appears, each tick does nothing.
                                   Dim Dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot Window AndAlso f.Visible)
                                   If Dialog Is Nothing Then Exit Sub
                                   ' The timer stops before Answer runs, so a later tick cannot
                                   ' answer the same dialog twice.
                                   Timer.Stop()
                                   Try
                                       Answer(Dialog)
                                   Catch ex As Exception
                                       Fault = ex
                                       Dialog.Close()
                                   End Try
                               End Sub
        Timer.Start()
        DirectCast(Window.Controls.Find(Button, True)(0), Button).PerformClick()
        Timer.Dispose()
        If Fault IsNot Nothing Then Throw Fault
    End Sub

    Private Shared Function Find(ByVal Window As Form, ByVal Name As String) As Control
        Return Window.Controls.Find(Name, True)(0)
    End Function

    Private Function Switches() As String()
        Dim Doc As New XmlDocument
        Doc.Load(Settings)
        ' Gives each Visual Pinball switch as "name|type|exepath|command" in file order, a
        ' different field order from WriteSettings.
        Return Doc.SelectNodes("//system[@name='Visual Pinball']/switch").Cast(Of XmlElement).Select(
            Function(s) s.GetAttribute("name") & "|" & s("type").InnerText & "|" & s("exepath").InnerText & "|" & s("command").InnerText).ToArray()
    End Function

    <Fact>
    Public Sub ConfigWindowAddsRenamesAndRemovesProgramsAndShowsTheLastRun()
        WriteSettings("Visual Pinball", "Old|0|old|12/27/1977 10:15:33")
        Dim Window As New Config
        Window.Show()
        Dim Emulator As ComboBox = Find(Window, "Combo_Emu_Select")
        Dim Process As ComboBox = Find(Window, "Combo_Process_Name")
        ' Choosing the system loads its switches and selects the first, Old, whose last run fills
        ' the two status items.
        Emulator.SelectedItem = "Visual Pinball"
        Assert.Equal("Old", Process.SelectedItem)
        Dim Status As StatusStrip = Find(Window, "StatusStrip1")
        Assert.Equal("LAST RUN: 12/27/1977 10:15:33", Status.Items(0).Text & " " & Status.Items(1).Text)

        ClickAndAnswer(Window, "Button_Add_Process",
            Sub(Dialog)
                Find(Dialog, "Text_Process_Name").Text = "Added"
                Find(Dialog, "Text_Process_Location").Text = Program
                Find(Dialog, "Text_Process_Args").Text = "added [gamename]"
                ' The launch type's index is saved as the type: index 2 is stored as 2.
                DirectCast(Find(Dialog, "Combo_Launch_Type"), ComboBox).SelectedIndex = 2
                DirectCast(Find(Dialog, "Button_OK"), Button).PerformClick()
            End Sub)
        ' OK saves at once: Added is appended after Old, with the program path and command as
        ' typed.
        Assert.Equal({"Old|0|" & Program & "|old", "Added|2|" & Program & "|added [gamename]"}, Switches())
        Assert.Equal("Visual Pinball", Emulator.SelectedItem)

        ' Setting SelectedItem to the item already selected raises no change, so Old is chosen
        ' first to make selecting Added refresh the status bar.
        Process.SelectedItem = "Old"
        Process.SelectedItem = "Added"
        ' Added has not run yet: the status bar no longer shows Old's last run.
        Assert.Equal("", Status.Items(0).Text & Status.Items(1).Text)
        ' The edit dialog opens filled with the selected switch; renaming keeps its type, command
        ' and place in the list.
        ClickAndAnswer(Window, "Button_Edit_Process",
            Sub(Dialog)
                Assert.Equal(Program, Find(Dialog, "Text_Process_Location").Text)
                Assert.Equal(2, DirectCast(Find(Dialog, "Combo_Launch_Type"), ComboBox).SelectedIndex)
                Find(Dialog, "Text_Process_Name").Text = "Renamed"
                DirectCast(Find(Dialog, "Button_OK"), Button).PerformClick()
            End Sub)
        Assert.Equal({"Old|0|" & Program & "|old", "Renamed|2|" & Program & "|added [gamename]"}, Switches())

        Process.SelectedItem = "Old"
        ' Removing asks for confirmation; its OK button is a top-level control of the dialog, so
        ' Dialog.Controls is searched without recursion.
        ClickAndAnswer(Window, "Button_Remove_Process",
            Sub(Dialog) DirectCast(Dialog.Controls.Cast(Of Control).First(Function(c) TypeOf c Is Button AndAlso c.Text = "OK"), Button).PerformClick())
        Assert.Equal({"Renamed|2|" & Program & "|added [gamename]"}, Switches())
        Assert.Equal({"Renamed"}, Process.Items.Cast(Of String).ToArray())
        Window.Close()
    End Sub

End Class
