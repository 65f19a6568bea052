' The plug-in keeps settings.xml and its log in Plugins\Xpadder beside the host (here the test
' runner), in Shared fields: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class XpadderTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Application.StartupPath, "Plugins", "Xpadder")
    Private ReadOnly Settings As String = Path.Combine(Folder, "settings.xml")
    Private ReadOnly Stand_In As String = Path.Combine(Path.GetTempPath(), "xpadder013-" & Guid.NewGuid.ToString("n"))
    Private ReadOnly Program As String = Path.Combine(Stand_In, "Xpadder.sh")

    Public Sub New()
        ' Starting without Plugins\Xpadder lets the fresh-install test see the plug-in create its
        ' own settings; the other tests recreate the folder in WriteSettings.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Stand_In)
        File.Copy(Path.Combine(RepoDir(), "stubs", "Xpadder", "Xpadder.sh"), Program)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Beside the test runner: leave nothing behind there.
        Directory.Delete(Folder, True)
        Try
            ' Plugins\ itself only when empty: another plug-in's tests may be using it.
            Directory.Delete(Path.GetDirectoryName(Folder))
        Catch ex As IOException
        End Try
        Directory.Delete(Stand_In, True)
    End Sub

    Private Shared Function RepoDir(<System.Runtime.CompilerServices.CallerFilePath> Optional ByVal Me_ As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Me_), "..", ".."))
    End Function

    ''' <summary>The stand-in's path, and systems as "Name|profile 1|profile 2|profile 3|profile 4" ("" for none).</summary>
    Private Sub WriteSettings(ParamArray Systems() As String)
        Dim Xml As String = "<xpadder><settings><xml_ver>1.1</xml_ver><exe>" & Program & "</exe></settings>"
        For Each System_ In Systems
            Dim v() As String = System_.Split("|"c)
            Xml &= "<system name=""" & v(0) & """>"
            ' A profile's number is its place in the string, and empty places are skipped: "Visual
            ' Pinball|/p/vp1.xpadderprofile||/p/vp3.xpadderprofile" writes profiles 1 and 3.
            For i As Integer = 1 To v.Length - 1
                If v(i) <> "" Then Xml &= "<profile number=""" & i & """>" & v(i) & "</profile>"
            Next
            Xml &= "</system>"
        Next
        ' Needed because the constructor deleted the folder.
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Settings, Xml & "</xpadder>")
    End Sub

    ''' <summary>Waits until the stand-in has logged Count calls, and returns the last one without its time.</summary>
    Private Function Call_(ByVal Count As Integer) As String
        Dim Log As String = Path.Combine(Stand_In, "calls.log")
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Do
            Dim Lines() As String = If(File.Exists(Log), File.ReadAllLines(Log), New String() {})
            ' Returns line Count of the log with the time before the first space removed, so later
            ' lines do not change the result. Polls every 20 ms and fails after 10 seconds.
            If Lines.Length >= Count Then Return Lines(Count - 1).Substring(Lines(Count - 1).IndexOf(" "c) + 1)
            If Clock.ElapsedMilliseconds > 10000 Then Assert.True(False, "the stand-in logged " & Lines.Length & " calls, not " & Count)
            Thread.Sleep(20)
        Loop
    End Function

    ''' <summary>
    ''' Builds a table of the given system in unmanaged memory; the caller frees the pointer.
    ''' </summary>
    Private Shared Function Info(ByVal System_Name As String) As IntPtr
        Dim Table As New PinballX.Plugin.PlugInInfo_1 With {.System = System_Name, .SystemName = System_Name, .TableFile = "Attack.vpx"}
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(Table))
        Marshal.StructureToPtr(Table, InfoPtr, False)
        Return InfoPtr
    End Function

    <Fact>
    Public Sub HostEventsSwitchBetweenTheFrontEndAndTheSystemProfiles()
        WriteSettings("PinballX Interface|/p/front end.xpadderprofile", "Visual Pinball|/p/vp1.xpadderprofile||/p/vp3.xpadderprofile")
        Dim VP As IntPtr = Info("Visual Pinball")
        Dim FP As IntPtr = Info("Future Pinball")
        Dim p As New PinballX.Plugin

        Assert.True(p.Initialize(VP))
        ' Initialize starts the front-end profile, and the space in its path stays inside one
        ' argument.
        Assert.Equal("[/p/front end.xpadderprofile] [/M]", Call_(1))
        p.Event_GameSelect(VP)
        Assert.True(p.Event_GameRun(VP))
        ' Visual Pinball's profiles 1 and 3 are passed in number order, and the empty profile 2 is
        ' left out.
        Assert.Equal("[/p/vp1.xpadderprofile] [/p/vp3.xpadderprofile] [/M]", Call_(2))
        p.Event_Parameters(VP)
        p.Event_GameExit(VP)
        ' GameSelect and Parameters start nothing, so game exit is call 3, back to the front end.
        Assert.Equal("[/p/front end.xpadderprofile] [/M]", Call_(3))
        ' A system without profiles runs with the mapper closed.
        Assert.True(p.Event_GameRun(FP))
        Assert.Equal("[/C]", Call_(4))
        p.Event_GameExit(FP)
        Assert.Equal("[/p/front end.xpadderprofile] [/M]", Call_(5))
        p.Event_App_Exit()
        ' Closing the application closes the mapper.
        Assert.Equal("[/C]", Call_(6))
        p.Dispose()
        Marshal.FreeHGlobal(VP)
        Marshal.FreeHGlobal(FP)
    End Sub

    <Fact>
    Public Sub AProgramThatHasExitedBeforeTheWaitIsNoFault()
        ' /bin/true often ends before the plug-in waits for it to be ready.
        Directory.CreateDirectory(Folder)
        ' The settings have no xml_ver and use /bin/true as the program; fifty rounds make the
        ' early exit likely to be hit.
        File.WriteAllText(Settings, "<xpadder><settings><exe>/bin/true</exe></settings><system name=""Visual Pinball""><profile number=""1"">/p/vp1.xpadderprofile</profile></system></xpadder>")
        Dim VP As IntPtr = Info("Visual Pinball")
        Dim p As New PinballX.Plugin

        Assert.True(p.Initialize(VP))
        For i As Integer = 1 To 50
            Assert.True(p.Event_GameRun(VP))
            p.Event_App_Exit()
        Next
        Marshal.FreeHGlobal(VP)
    End Sub

    <Fact>
    Public Sub FreshInstallRunsTheEventsAndLogsThatNoPathIsSet()
        ' No settings are written, as on a fresh install.
        Dim VP As IntPtr = Info("Visual Pinball")
        Dim p As New PinballX.Plugin

        Assert.True(p.Initialize(VP))
        Assert.True(p.Event_GameRun(VP))
        p.Event_GameExit(VP)
        p.Event_App_Exit()

        Dim Log() As String = File.ReadAllLines(Path.Combine(Folder, "xpadder.log"))
        ' Each of the four events logs that the path is missing, yet the plug-in still writes a
        ' settings file and starts nothing.
        Assert.Equal(4, Log.Count(Function(l) l.EndsWith("[ERROR] Xpadder.exe path is not set!")))
        Assert.True(File.Exists(Settings))
        Assert.False(File.Exists(Path.Combine(Stand_In, "calls.log")))
        Marshal.FreeHGlobal(VP)
    End Sub

    Private Shared Function Find(ByVal Window As Form, ByVal Name As String) As Control
        Return Window.Controls.Find(Name, True)(0)
    End Function

    Private Shared Function Boxes(ByVal Window As Form) As String
        ' Joins the four profile boxes with "|", as in "vp1.xpadderprofile||vp3.xpadderprofile|";
        ' the boxes show file names, not full paths.
        Return String.Join("|", {"Text_P1", "Text_P2", "Text_P3", "Text_P4"}.Select(Function(n) Find(Window, n).Text))
    End Function

    <Fact>
    Public Sub ConfigWindowRemovesASystemsProfilesAndSavesTheRestOnExit()
        WriteSettings("Visual Pinball|/p/vp1.xpadderprofile||/p/vp3.xpadderprofile", "Future Pinball|/p/fp1.xpadderprofile|/p/fp2.xpadderprofile")
        Dim Window As New Config
        Window.Show()
        Assert.Equal(Program, Find(Window, "Text_Xpadder_EXE").Text)
        Assert.True(Find(Window, "Group_Profiles").Enabled)
        Dim Systems As ComboBox = Find(Window, "Combo_Emulator")
        Systems.SelectedItem = "Visual Pinball"
        Assert.Equal("vp1.xpadderprofile||vp3.xpadderprofile|", Boxes(Window))
        Systems.SelectedItem = "Future Pinball"
        Assert.Equal("fp1.xpadderprofile|fp2.xpadderprofile||", Boxes(Window))

        ' Remove clears the profiles of the selected system, Future Pinball.
        DirectCast(Find(Window, "Button_Remove_Profile"), Button).PerformClick()
        Assert.Equal("|||", Boxes(Window))
        ' Exit saves: the system left without profiles is dropped from the file, while Visual
        ' Pinball keeps its two profiles.
        DirectCast(Find(Window, "Button_Exit"), Button).PerformClick()

        Dim Saved As New XmlDocument
        Saved.Load(Settings)
        Assert.Equal(Program, Saved.SelectSingleNode("/xpadder/settings/exe").InnerText)
        Assert.Equal({"Visual Pinball"}, Saved.SelectNodes("/xpadder/system").Cast(Of XmlElement).Select(Function(s) s.GetAttribute("name")).ToArray())
        Assert.Equal(2, Saved.SelectNodes("/xpadder/system/profile").Count)
    End Sub

    <Fact>
    Public Sub ConfigWindowSavesWhenClosedWithoutExit()
        WriteSettings("Visual Pinball|/p/vp1.xpadderprofile", "Future Pinball|/p/fp1.xpadderprofile")
        Dim Window As New Config
        Window.Show()
        DirectCast(Find(Window, "Combo_Emulator"), ComboBox).SelectedItem = "Future Pinball"
        DirectCast(Find(Window, "Button_Remove_Profile"), Button).PerformClick()
        ' As the title-bar close does.
        Window.Close()

        ' Closing without Exit saves too, so Future Pinball, left without profiles, is gone from
        ' the file.
        Dim Saved As New XmlDocument
        Saved.Load(Settings)
        Assert.Equal({"Visual Pinball"}, Saved.SelectNodes("/xpadder/system").Cast(Of XmlElement).Select(Function(s) s.GetAttribute("name")).ToArray())
    End Sub

End Class
