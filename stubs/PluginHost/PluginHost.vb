' Stand-in for the front-end host program that loads plug-ins (008, 009, 013). The real host can't
' be had here; this plays its part and no more: it loads the plug-in DLL, creates PinballX.Plugin
' by name (late-bound), fills the plug-in's own PlugInInfo_1 from the command line, and makes the
' host's calls in the host's order, printing each result, or calls Configure. Config\ and Plugins\
' are looked for beside this exe (Application.StartupPath).
'
'   PluginHost.exe events <plugin.dll> <system> <tablefile> <tablepath> [parameters] [pause-ms]
'   PluginHost.exe configure <plugin.dll>

Module PluginHost

    <STAThread>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 OrElse Not ((args(0) = "events" AndAlso args.Length >= 5) OrElse args(0) = "configure") Then
            Console.WriteLine("usage: PluginHost.exe events <plugin.dll> <system> <tablefile> <tablepath> [parameters] [pause-ms]")
            Console.WriteLine("       PluginHost.exe configure <plugin.dll>")
            Return 2
        End If

        Dim pluginType As Type = Assembly.LoadFrom(Path.GetFullPath(args(1))).GetType("PinballX.Plugin", True)
        Dim plugin As Object = Activator.CreateInstance(pluginType)
        Console.WriteLine("Plug-in: " & plugin.Name & " " & plugin.Version & " by " & plugin.Author & " - " & plugin.Description & " (plug-in version " & plugin.PluginVersion & ")")

        If args(0) = "configure" Then
            plugin.Configure()
            Console.WriteLine("Configure closed")
            Return 0
        End If

        ' The host's table details, in the layout the plug-in itself declares.
        Dim infoType As Type = pluginType.GetNestedType("PlugInInfo_1")
        Dim info As ValueType = Activator.CreateInstance(infoType)
        Dim values As New Dictionary(Of String, Object) From {
            {"System", args(2)}, {"SystemName", args(2)},
            {"GameName", Path.GetFileNameWithoutExtension(args(3))},
            {"GameDescription", Path.GetFileNameWithoutExtension(args(3))},
            {"GameShortDescription", Path.GetFileNameWithoutExtension(args(3))},
            {"TableFile", args(3)}, {"TablePath", args(4)},
            {"Parameters", If(args.Length > 5, args(5), "")}}
        For Each field As FieldInfo In infoType.GetFields()
            If values.ContainsKey(field.Name) Then field.SetValue(info, values(field.Name))
        Next
        Dim InfoPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(infoType))
        Marshal.StructureToPtr(info, InfoPtr, False)
        Dim pause As Integer = If(args.Length > 6, CInt(args(6)), 1000)

        Calling("Initialize")
        Dim loaded As Boolean = plugin.Initialize(InfoPtr)
        Console.WriteLine("  -> " & loaded)
        If Not loaded Then
            ' The host does not load a plug-in whose Initialize returns False.
            Console.WriteLine("plug-in not loaded")
            Return 1
        End If
        Calling("Event_GameSelect") : plugin.Event_GameSelect(InfoPtr) : Thread.Sleep(pause)
        Dim keys(255) As Boolean
        Dim buttons(31) As Boolean
        Calling("Event_Input") : Console.WriteLine("  -> " & plugin.Event_Input(keys, buttons, 0))
        Calling("Event_ScreenSaver(1)") : Console.WriteLine("  -> " & plugin.Event_ScreenSaver(1))
        ' The screen saver turns the wheel.
        Calling("Event_GameSelect") : plugin.Event_GameSelect(InfoPtr) : Thread.Sleep(pause)
        Calling("Event_ScreenSaver(2)") : Console.WriteLine("  -> " & plugin.Event_ScreenSaver(2)) : Thread.Sleep(pause)
        Calling("Event_GameRun") : Console.WriteLine("  -> " & plugin.Event_GameRun(InfoPtr)) : Thread.Sleep(pause)
        ' The game plays between Event_Parameters and Event_GameExit.
        Calling("Event_Parameters") : Console.WriteLine("  -> " & plugin.Event_Parameters(InfoPtr)) : Thread.Sleep(pause)
        Calling("Event_GameExit") : plugin.Event_GameExit(InfoPtr) : Thread.Sleep(pause)
        Calling("Event_App_Exit") : plugin.Event_App_Exit()
        Calling("Dispose") : plugin.Dispose()
        Marshal.DestroyStructure(InfoPtr, infoType)
        Marshal.FreeHGlobal(InfoPtr)
        Return 0
    End Function

    Private Sub Calling(ByVal name As String)
        Console.WriteLine(Date.Now.ToString("HH:mm:ss.fff") & " host calls " & name)
    End Sub

End Module
