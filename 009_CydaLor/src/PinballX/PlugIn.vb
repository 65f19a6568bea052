Imports System.IO
Imports System.Runtime.InteropServices
Imports CydaLor

Namespace PinballX
Partial Public Class Plugin

    Private disposed As Boolean = False
    Private log As New CydaLor.Logger
    ''' <summary>
    ''' Launcher_XML is Shared in CydaLor.XML, so this instance and any other share one settings
    ''' document.
    ''' </summary>
    Private xml As New CydaLor.XML
    ''' <summary>
    ''' Constructing this sets the Shared install path. Initialize_XML reads Paths.Plugin_Path,
    ''' which depends on it, and field initializers run before Initialize is called.
    ''' </summary>
    Private pbx As New CydaLor.PinballX

    ' *************************************************************************************
    '                          PinballX Required Plug In Members
    ' *************************************************************************************

    Public ReadOnly Property Name() As String
        Get
            Return "QuickLaunch for PinballX"
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return "1.0.4"
        End Get
    End Property

    Public ReadOnly Property Author() As String
        Get
            Return "Pat Example"
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return "Launch multiple programs with your tables!"
        End Get
    End Property

    Public ReadOnly Property PluginVersion() As String
        Get
            Return "1"
        End Get
    End Property

    ' *************************************************************************************
    '                           HERE IS WHERE THE FUN BEGINS
    ' *************************************************************************************

    Public Sub a()

    End Sub

    Public Function Initialize(ByVal InfoPtr As IntPtr) As Boolean

        Dim Info As PlugInInfo_1

        Info = Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1))
        ' Must run before any event handler, since the handlers query the loaded document's root
        ' element.
        Initialize_XML()

        Return True

    End Function

    Public Sub Configure()

        Dim Config As New Config
        Config.ShowDialog()

    End Sub

    Public Sub Event_App_Exit()

    End Sub

    Public Sub Event_GameSelect(ByVal InfoPtr As IntPtr)

        Dim Info As PlugInInfo_1

        Info = Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1))

    End Sub

    ''' <summary>
    ''' Starts every switch of type "0" configured for this table's system. Each item is
    ''' "exepath|command|switch name" and has its placeholders filled before launch.
    ''' </summary>
    Public Function Event_GameRun(ByVal InfoPtr As IntPtr) As Boolean

        Dim Info As PlugInInfo_1
        Dim launch_items As ArrayList
        Dim launcher As Launcher
        Dim tmpStr As String
        Dim tmpStr_Array() As String

        Info = Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1))

        ' A system with no entry in the settings file launches nothing.
        If xml.Check_For_System(Info.SystemName) = True Then
            launch_items = xml.Get_Launch_Items(Info.SystemName, "0")

            ' Get_Launch_Items returns Nothing rather than an empty list when no switch matches.
            If launch_items Is Nothing = False Then
                For Each tmpStr In launch_items
                    ' Index 0 is the exe path, 1 the command and 2 the switch name, in the order
                    ' Get_Launch_Items joins them. A "|" inside a stored path or command shifts
                    ' these parts.
                    tmpStr_Array = tmpStr.Split("|"c)
                    tmpStr_Array(0) = ReplaceVariables(tmpStr_Array(0), Info)
                    tmpStr_Array(1) = ReplaceVariables(tmpStr_Array(1), Info)
                    ' Written before the Launcher is created, so the time is kept even if that
                    ' construction throws. "G" is the current culture's short date plus long time.
                    xml.Write_Last_Run(Info.SystemName, tmpStr_Array(2), Date.Now.ToString("G"))
                    xml.Save()
                    launcher = New Launcher(tmpStr_Array(0), tmpStr_Array(1))
                Next
            End If
        End If

        Return True

    End Function

    Public Function Event_Input(ByVal Input_Keys() As Boolean, ByVal Input_Buttons() As Boolean, ByVal PinballXStatus As Integer) As Boolean

        ' Get key states for this frame - pressed or released

        ' Note: You will need to link with the Managed DirectX Library (managed for C++) to convert your read
        ' DirectX Input codes to Windows_Forms.Keys codes. You got it, you will have to DirectX Input as well
        ' as this will be in addition to PinballX functions. Both workning on the same keys (sort of).

        Dim escapeState As Boolean = Input_Keys(CInt(Keys.Escape))

        ' Get Joystick Button states

        Dim button_1_state As Boolean = Input_Buttons(0)

    End Function

    ''' <summary>
    ''' Starts every switch of type "2", then hands the table parameters back to the front end.
    ''' </summary>
    Public Function Event_Parameters(ByVal InfoPtr As IntPtr) As String

        Dim Info As PlugInInfo_1
        Dim launch_items As ArrayList
        Dim launcher As Launcher
        Dim tmpStr As String
        Dim tmpStr_Array() As String

        Info = Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1))

        If xml.Check_For_System(Info.SystemName) = True Then
            launch_items = xml.Get_Launch_Items(Info.SystemName, "2")

            If launch_items Is Nothing = False Then
                For Each tmpStr In launch_items
                    tmpStr_Array = tmpStr.Split("|"c)
                    tmpStr_Array(0) = ReplaceVariables(tmpStr_Array(0), Info)
                    tmpStr_Array(1) = ReplaceVariables(tmpStr_Array(1), Info)
                    launcher = New Launcher(tmpStr_Array(0), tmpStr_Array(1))
                    ' Written after the Launcher is created, so if construction throws no time is
                    ' recorded for this switch.
                    xml.Write_Last_Run(Info.SystemName, tmpStr_Array(2), Date.Now.ToString("G"))
                    xml.Save()
                Next
            End If
        End If

        ' Returned as received. ReplaceVariables gets Info ByVal and changes only the command line
        ' it is given.
        Return Info.Parameters

    End Function

    ''' <summary>
    ''' Starts every switch of type "1" for the system of the table that just exited.
    ''' </summary>
    Public Sub Event_GameExit(ByVal InfoPtr As IntPtr)

        Dim Info As PlugInInfo_1
        Dim launch_items As ArrayList
        Dim launcher As Launcher
        Dim tmpStr As String
        Dim tmpStr_Array() As String

        Info = Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1))

        If xml.Check_For_System(Info.SystemName) = True Then
            launch_items = xml.Get_Launch_Items(Info.SystemName, "1")

            If launch_items Is Nothing = False Then
                For Each tmpStr In launch_items
                    tmpStr_Array = tmpStr.Split("|"c)
                    tmpStr_Array(0) = ReplaceVariables(tmpStr_Array(0), Info)
                    tmpStr_Array(1) = ReplaceVariables(tmpStr_Array(1), Info)
                    launcher = New Launcher(tmpStr_Array(0), tmpStr_Array(1))
                    xml.Write_Last_Run(Info.SystemName, tmpStr_Array(2), Date.Now.ToString("G"))
                    xml.Save()
                Next
            End If
        End If

    End Sub

    Public Function Event_ScreenSaver(ByVal Type As Integer) As Boolean

        ' No need to logic, not 'type' dependant - this just allows plugin to
        ' deny screen server (true/false)

        Select Case Type
            Case 1
                ' Going to a .avi collection
            Case 2
                ' Going to image(s)
        End Select

        Return True

    End Function

    Public Sub Dispose()

        '   IMPORTANT:
        ' ***************************************************
        ' 1> By Policy, Do Not Use "End" Statements ANYWHERE.
        ' 2> By Policy, If you must Quit or error out, use
        '   "Throw New Exception("Error/Quit Reason Here")" style commands.
        ' "End" ends the program/plugin instantly, skipping the plugin Dispose execution below.
        ' All processes used by the plugin have to be terminated, or PinballX will hang while
        ' trying to exit (Task Manager required if "End" used).

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

        ' Add code to ensure everything gets killed, and correctly

        If Not Me.disposed Then

            ' Dispose of everything if you can

        End If

        ' Set after the check, so later calls find it True and skip the disposal block.
        Me.disposed = True

    End Sub

    ''' <summary>
    ''' The settings file lives at Plugins\QuickLaunch\Settings.xml under the install path. The
    ''' folder is created first because Create opens the file with XmlTextWriter, which fails when
    ''' the folder is missing.
    ''' </summary>
    Private Sub Initialize_XML()

        Dim XML_Path As String
        Dim DIR_Path As String
        XML_Path = Path.Combine(CydaLor.PinballX.Paths.Plugin_Path, "QuickLaunch\Settings.xml")
        DIR_Path = Path.GetDirectoryName(XML_Path)
        If Directory.Exists(DIR_Path) = False Then Directory.CreateDirectory(DIR_Path)
        xml.Load(XML_Path)

    End Sub

    ''' <summary>
    ''' Fills [name] placeholders with table details. The caller's string is also overwritten
    ''' because cmdLine is ByRef.
    ''' </summary>
    Private Function ReplaceVariables(ByRef cmdLine As String, ByVal Info As PlugInInfo_1) As String

        ' The whole line is lowercased so placeholders match in any case, e.g. "[TableFile]".
        ' Paths and arguments in it are lowercased too, while substituted values keep their own
        ' case.
        cmdLine = cmdLine.ToLower
        ' Replacements run in this order over the growing string, so a value inserted earlier that
        ' holds a later placeholder gets replaced as well. A field that is Nothing removes its
        ' placeholder.
        cmdLine = cmdLine.Replace("[system]", Info.System)
        cmdLine = cmdLine.Replace("[systemname]", Info.SystemName)
        cmdLine = cmdLine.Replace("[ini]", Info.INI)
        cmdLine = cmdLine.Replace("[gamename]", Info.GameName)
        cmdLine = cmdLine.Replace("[description]", Info.GameDescription)
        cmdLine = cmdLine.Replace("[shortdescription]", Info.GameShortDescription)
        cmdLine = cmdLine.Replace("[tablefile]", Info.TableFile)
        cmdLine = cmdLine.Replace("[tablepath]", Info.TablePath)
        cmdLine = cmdLine.Replace("[parameters]", Info.Parameters)
        cmdLine = cmdLine.Replace("[displaywidth]", Info.DisplayWidth.ToString)
        cmdLine = cmdLine.Replace("[displayheight]", Info.DisplayHeight.ToString)
        cmdLine = cmdLine.Replace("[displayrotation]", Info.DisplayRotation.ToString)
        ' Boolean text is "True" or "False", inserted after lowercasing, so it stays capitalised.
        cmdLine = cmdLine.Replace("[displaywindowed]", Info.DisplayWindowed.ToString)
        cmdLine = cmdLine.Replace("[displayplayfield]", Info.PlayFieldDisplayNbr.ToString)
        cmdLine = cmdLine.Replace("[displaybackglass]", Info.BackGlassDisplayNbr.ToString)
        cmdLine = cmdLine.Replace("[displaydmd]", Info.DMDDisplayNbr.ToString)
        cmdLine = cmdLine.Replace("[displayfilter]", Info.Filter)
        cmdLine = cmdLine.Replace("[video-playfield]", Info.VideoImage_Playfield)
        cmdLine = cmdLine.Replace("[video-backglass]", Info.VideoImage_BackGlass)
        cmdLine = cmdLine.Replace("[video-dmd]", Info.VideoImage_DMD)
        cmdLine = cmdLine.Replace("[video-wheel]", Info.VideoImage_Wheel)
        cmdLine = cmdLine.Replace("[lastplayed]", Info.LastPlayed)
        cmdLine = cmdLine.Replace("[timesplayed]", Info.TimesPlayed.ToString)
        cmdLine = cmdLine.Replace("[secondsplayed]", Info.SecondsPlayed.ToString)
        cmdLine = cmdLine.Replace("[hiscore_1]", Info.HighScore_1)
        cmdLine = cmdLine.Replace("[hiscore_2]", Info.HighScore_2)
        cmdLine = cmdLine.Replace("[hiscore_3]", Info.HighScore_3)

        Return cmdLine

    End Function


End Class
End Namespace
