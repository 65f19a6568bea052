' Drives LED outputs through two controller wrappers, CLEDWiz and CPACDrive, in response to host
' events. Load initializes both wrappers and fills four command lists from LED.ini, which sits
' next to the assembly. Each host event hands one list to LaunchThread, which stops any running
' worker and starts RunThread on a low-priority background thread to play that list. The callers
' and the worker share DoExitThread and Commands_Thread. Commands_Last keeps a copy of the list so
' that an identical looping list is not restarted. Event_Parameters stops the worker and shuts
' down both drivers, and Event_GameExit initializes them again.
Imports Microsoft.VisualBasic
Imports System.Threading
Imports System.IO.Path
Imports System.Runtime.InteropServices

Public Class Plugin


    ''' <summary>
    ''' The host's memory is read into this structure by Marshal.PtrToStructure in field order. The
    ''' order and types of these fields must therefore match the layout the host passes, or every
    ''' event that reads it gets shifted values.
    ''' </summary>
    Public Structure PlugInInfo_1

        Public System As String ' Table System. File Path
        Public SystemName As String
        Public INI As String
        Public GameName As String ' Table File Name without extension
        Public GameDescription As String ' Table Full Name
        Public GameShortDescription As String ' Table File Name Short Desc
        Public TableFile As String ' Table File Name
        Public TablePath As String ' Table Full FilePath
        Public Parameters As String

        Public DisplayWidth As Integer
        Public DisplayHeight As Integer
        Public DisplayRotation As Integer ' 0 = 0 degrees ... 3=270 degrees
        Public DisplayWindowed As Boolean

        Public PlayFieldDisplayNbr As Integer
        Public BackGlassDisplayNbr As Integer
        Public DMDDisplayNbr As Integer

        Public Filter As String

        ' variables added in PBX 1.20
        Public VideoImage_Playfield As String
        Public VideoImage_BackGlass As String
        Public VideoImage_DMD As String
        Public VideoImage_Wheel As String

        Public LastPlayed As String
        Public TimesPlayed As Long
        Public SecondsPlayed As Long

        Public HighScore_1 As String
        Public HighScore_2 As String
        Public HighScore_3 As String

        Public Rating As Integer

    End Structure

    ''' <summary>
    ''' Load sets this to False at its start and back to True only once at least one driver has
    ''' initialized and all four lists are loaded.
    ''' </summary>
    Public Initialized As Boolean = False
    Public Ini As inireadernet

    ''' <summary>
    ''' Event_ScreenSaver sets and clears this flag, and Event_GameSelect uses it to choose which
    ''' list to play.
    ''' </summary>
    Private RunningAttract As Boolean = False

    Public AssemblyPath As String

    Dim disposed As Boolean = False

    ''' <summary>
    ''' LoadINI reads these as integers 0 through 4 in this order, so Led_On is 0 and _Loop is 4.
    ''' Reordering the members changes what every saved LED.ini means. RunThread gives Wait no
    ''' action of its own; it only pauses for its Wait field.
    ''' </summary>
    Public Enum Enum_LEDCommand
        Led_On
        Led_Off
        All_Led_Off
        Wait
        _Loop
    End Enum

    ''' <summary>
    ''' One step of a sequence. Ports holds output numbers on Device, and Wait is the pause in
    ''' milliseconds after the step runs.
    ''' </summary>
    Public Structure Struct_LEDCommand
        Public CMD As Enum_LEDCommand
        Public Device As Integer
        Public Ports() As Integer
        Public Wait As Integer
    End Structure

    Friend LedWiz As CLEDWiz = Nothing
    Friend PDrive As CPACDrive = Nothing
    Public UserControlToDelete As UC_CMD = Nothing
    Public Commands_Select_Attract() As Struct_LEDCommand
    Public Commands_Select() As Struct_LEDCommand
    Public Commands_Input() As Struct_LEDCommand
    Public Commands_Launch() As Struct_LEDCommand
    ''' <summary>
    ''' The worker thread iterates this list. LaunchThread replaces it only after the previous
    ''' worker has ended.
    ''' </summary>
    Public Commands_Thread() As Struct_LEDCommand
    ''' <summary>
    ''' This starts empty so that UBound returns -1 and the loop in LaunchThread is skipped before
    ''' the first launch.
    ''' </summary>
    Public Commands_Last() As Struct_LEDCommand = {}
    Public Commands_Null() As Struct_LEDCommand = {}


    Public _Thread As Thread = Nothing
    ''' <summary>
    ''' The worker polls this flag at the top of its loop, after each command and every 5 ms during
    ''' long waits. The stop routines set it, then spin until the thread is no longer alive.
    ''' </summary>
    Public DoExitThread As Boolean = False

    ''' <summary>
    ''' Rebuilds LEDCommandArr from INI sections named Section_1 through Section_50, for example
    ''' Commands_Select_1. Sections that are missing or invalid are skipped, so numbering may have
    ''' gaps and order follows the section number.
    ''' </summary>
    Public Sub LoadINI(ByVal Section As String, ByRef LEDCommandArr() As Struct_LEDCommand)
        LEDCommandArr = {}

        ' Ports are limited to 0 through 31, but to 0 through 15 when any CPACDrive device exists.
        Dim MaxPort As Integer = 31
        If PDrive.NumDevices > 0 Then
            MaxPort = 15
        End If

        Dim CommandType As Integer
        Dim iCnt As Integer
        For iCnt = 1 To 50

            CommandType = Ini.ReadInteger(Section & "_" & iCnt.ToString, "CMD", -1)
            ' A missing CMD reads as -1 and is rejected, as is any value outside the five enum
            ' members.
            If CommandType < 0 Or CommandType > 4 Then
                Continue For
            End If

            Dim Device As Integer = Ini.ReadInteger(Section & "_" & iCnt.ToString, "Device", -1)

            ' The device index must be non-negative and below the device count of at least one of
            ' the two drivers.
            If Device < 0 Or (Device >= LedWiz.NumDevices AndAlso Device >= PDrive.NumDevices) Then
                Continue For
            End If

            Dim Wait As Integer = Ini.ReadInteger(Section & "_" & iCnt.ToString, "Wait", 0)

            ' Appends one element by growing the array. The last element is then filled through
            ' UBound.
            ReDim Preserve LEDCommandArr(UBound(LEDCommandArr) + 1)
            LEDCommandArr(UBound(LEDCommandArr)).CMD = CommandType
            LEDCommandArr(UBound(LEDCommandArr)).Device = Device
            LEDCommandArr(UBound(LEDCommandArr)).Wait = Wait

            ' Starts the element with an empty port array, so a section with no usable ports still
            ' yields a command with zero ports.
            ReDim LEDCommandArr(UBound(LEDCommandArr)).Ports(-1)
            Dim Ports As String = Ini.ReadString(Section & "_" & iCnt.ToString, "Ports", "")
            ' Ports are separated by semicolons. With MaxPort 15, the string "1;5;x;40" gives
            ' ports 1 and 5: "x" fails conversion and 40 is out of range.
            Dim PortsArr() As String = Split(Ports, ";")

            For Each SplitPort In PortsArr

                Dim CPort As Integer = -1
                ' If the text cannot convert, the exception is swallowed and CPort stays -1, so
                ' the range check drops that entry.
                Try
                    CPort = SplitPort
                Catch ex As Exception

                End Try

                If CPort >= 0 AndAlso CPort <= MaxPort Then
                    ReDim Preserve LEDCommandArr(UBound(LEDCommandArr)).Ports(UBound(LEDCommandArr(UBound(LEDCommandArr)).Ports) + 1)
                    LEDCommandArr(UBound(LEDCommandArr)).Ports(UBound(LEDCommandArr(UBound(LEDCommandArr)).Ports)) = CPort
                End If

            Next

        Next iCnt
    End Sub

    ''' <summary>
    ''' Starts the worker on LEDCmds, unless a looping list identical to it is already running, in
    ''' which case the running thread is left untouched and the animation is not restarted.
    ''' </summary>
    Public Sub LaunchThread(ByVal LEDCmds() As Struct_LEDCommand)


        If _Thread IsNot Nothing Then

            Dim HasLoop As Boolean = False
            ' HasLoop can only become True while the thread is alive, so a finished or non-looping
            ' sequence is always restarted.
            If _Thread.IsAlive Then
                For iCnt As Integer = 0 To UBound(Commands_Last)
                    Dim LEDCommand As Struct_LEDCommand = Commands_Last(iCnt)

                    If LEDCommand.CMD = Enum_LEDCommand._Loop Then
                        HasLoop = True
                        Exit For
                    End If
                Next iCnt
            End If

            Dim CompareOK As Boolean = True

            ' The lists count as equal only if they have the same length, are non-empty, and every
            ' step matches in CMD, Device, Wait and each port in order.
            If HasLoop Then
                If UBound(Commands_Last) <> UBound(LEDCmds) Then
                    CompareOK = False
                ElseIf UBound(Commands_Last) < 0 Then
                    CompareOK = False
                Else
                    For iCnt As Integer = 0 To UBound(Commands_Last)
                        If CompareOK = False Then
                            Exit For
                        End If

                        Dim LEDCommand1 As Struct_LEDCommand = LEDCmds(iCnt)
                        Dim LEDCommand2 As Struct_LEDCommand = Commands_Last(iCnt)

                        ' Check LEDCommand Stats
                        If LEDCommand1.CMD <> LEDCommand2.CMD OrElse _
                            LEDCommand1.Device <> LEDCommand2.Device OrElse _
                            LEDCommand1.Wait <> LEDCommand2.Wait Then
                            CompareOK = False
                            Exit For
                        End If

                        ' Check Ports

                        If UBound(LEDCommand1.Ports) <> UBound(LEDCommand2.Ports) Then
                            CompareOK = False
                        ElseIf UBound(LEDCommand2.Ports) >= 0 Then
                            For iCnt2 As Integer = 0 To UBound(LEDCommand2.Ports)

                                If LEDCommand1.Ports(iCnt2) <> LEDCommand2.Ports(iCnt2) Then
                                    CompareOK = False
                                    Exit For
                                End If

                            Next
                        End If

                    Next iCnt
                End If

                If CompareOK Then
                    Return
                End If
            End If

            ' Signals the worker and blocks, polling every 10 ms, until it exits. Commands_Thread
            ' is therefore never swapped while the old thread still reads it.
            DoExitThread = True

            While (_Thread.IsAlive)
                DoExitThread = True
                Thread.Sleep(10)
            End While
        End If

        DoExitThread = False

        ' Enter Thread Section

        Commands_Thread = LEDCmds
        ' Commands_Last is resized before the empty check. An empty list therefore leaves
        ' Commands_Last empty and starts no thread, which also turns the LEDs stay as they were.
        ReDim Commands_Last(UBound(Commands_Thread))
        If UBound(Commands_Thread) < 0 Then
            Return
        End If

        Array.Copy(Commands_Thread, Commands_Last, UBound(Commands_Thread) + 1)

        _Thread = New Thread(AddressOf RunThread)
        _Thread.IsBackground = True
        _Thread.Priority = Threading.ThreadPriority.Lowest

        _Thread.Start()

        ' Waits at most about 55 ms (11 checks of 5 ms) for the new thread to report alive, so
        ' that a LaunchThread call right after sees IsAlive correctly.
        For iCnt As Integer = 0 To 10
            If _Thread.IsAlive Then
                Exit For
            End If
            Thread.Sleep(5)
        Next
    End Sub

    ''' <summary>
    ''' Plays Commands_Thread once from start to end. A _Loop step jumps back to the first step, so
    ''' a list ending in _Loop repeats until DoExitThread is set.
    ''' </summary>
    Private Sub RunThread()
Start_Command:
        ' X Loop

        Do
            If DoExitThread Then
                Exit Do
            End If

            For Each LEDCommand In Commands_Thread
                Select Case LEDCommand.CMD
                    Case Enum_LEDCommand._Loop
                        ' Restarts the For Each from the first command. Steps after a _Loop are
                        ' never reached.
                        GoTo Start_Command

                    Case Enum_LEDCommand.Led_On
                        For Each Port In LEDCommand.Ports
                            ' Every port is first written to the buffers, and each driver then
                            ' commits once, so all ports of a step change together.
                            LedWiz.SetSingleLEDIntensityBuffer(LEDCommand.Device, Port, 49)
                            LedWiz.SetSingleLEDStateBuffer(LEDCommand.Device, Port, True)

                            ' The CPACDrive side only receives ports 0 through 15. Higher ports
                            ' reach CLEDWiz alone.
                            If Port <= 15 Then
                                PDrive.SetSingleLEDStateBuffer(LEDCommand.Device, Port, True)
                            End If
                        Next
                        LedWiz.SeLEDIntensityCommit()
                        LedWiz.SeLEDStateCommit()
                        PDrive.SetLEDStateCommit()
                        ' A short or zero Wait still gets 3 ms after the commit, so that
                        ' back-to-back steps do not reach the hardware with no gap between them.
                        If LEDCommand.Wait <= 2 Then
                            Thread.Sleep(3)
                        End If
                    Case Enum_LEDCommand.Led_Off
                        For Each Port In LEDCommand.Ports
                            LedWiz.SetSingleLEDStateBuffer(LEDCommand.Device, Port, False)
                            LedWiz.SetSingleLEDIntensityBuffer(LEDCommand.Device, Port, 0)
                            If Port <= 15 Then
                                PDrive.SetSingleLEDStateBuffer(LEDCommand.Device, Port, False)
                            End If
                        Next
                        LedWiz.SeLEDIntensityCommit()
                        LedWiz.SeLEDStateCommit()
                        PDrive.SetLEDStateCommit()
                        If LEDCommand.Wait <= 2 Then
                            Thread.Sleep(3)
                        End If
                    Case Enum_LEDCommand.All_Led_Off
                        LedWiz.SetLEDStateAll(False)
                        PDrive.SetLEDStateAll(False)
                        If LEDCommand.Wait <= 2 Then
                            Thread.Sleep(3)
                        End If
                End Select

                If LEDCommand.Wait > 0 Then
                    If LEDCommand.Wait <= 5 Then
                        Thread.Sleep(LEDCommand.Wait)
                    Else
                        ' Long waits sleep in 5 ms slices so that a stop request is noticed
                        ' quickly. For example, with Wait 100 the loop ends once TickCount shows
                        ' 100 ms have passed, or after at most 21 slices.
                        Dim Cur As Integer = System.Environment.TickCount
                        For iCnt2 As Integer = 0 To LEDCommand.Wait Step 5
                            Thread.Sleep(5)
                            If DoExitThread Then
                                Exit Sub
                            End If
                            If (System.Environment.TickCount - Cur >= LEDCommand.Wait) Then
                                Exit For
                            End If
                        Next iCnt2
                    End If
                End If
                If DoExitThread Then
                    Exit Sub
                End If
            Next

            ' Reached only when the list ends without _Loop, which ends the thread after a single
            ' pass.
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reads the host info into Info without using it, then performs the same setup as Load.
    ''' </summary>
    Public Function Initialize(ByVal InfoPtr As IntPtr) As Boolean

        Dim Info As PlugInInfo_1

        Info = CType(Marshal.PtrToStructure(InfoPtr, Info.GetType), PlugInInfo_1)
        Return Load()

    End Function

    Public Function Load() As Boolean
        Initialized = False

        LedWiz = New CLEDWiz(IntPtr.Zero)
        PDrive = New CPACDrive()

        ' And is not short-circuiting, so both drivers are always initialized. Loading fails only
        ' if neither one comes up.
        If LedWiz.Initialize() = False And PDrive.Initialize() < 1 Then
            Return False
        End If

        AssemblyPath = GetDirectoryName(Me.GetType().Assembly.Location)

        ' The INI file is expected in the plugin assembly's own folder.
        Ini = New inireadernet(AssemblyPath & "\LED.ini")

        LoadINI("Commands_Select_Attract", Commands_Select_Attract)
        LoadINI("Commands_Launch", Commands_Launch)
        LoadINI("Commands_Select", Commands_Select)
        LoadINI("Commands_Input", Commands_Input)


        Initialized = True
        Return True 'if returns false, plugin will not load
    End Function

    '================================================================
    'Configure this plugin - called by "Configure" button in Plugins
    '================================================================
    Public Sub Configure()
        ' The INI reader is recreated here, so the configuration form works even if Load was never
        ' called.
        AssemblyPath = GetDirectoryName(Me.GetType().Assembly.Location)
        Ini = New inireadernet(AssemblyPath & "\LED.ini")

        'display configuration form, modal
        Dim f As New Configuration(Me)
        f.ShowDialog()

    End Sub

    Public Function Event_DisableDMD() As Boolean

    End Function

    Public Function Event_Input(ByVal Input_Keys() As Boolean, ByVal Input_Buttons() As Boolean, ByVal PinballXStatus As Integer) As Boolean
        'by returning True, PinballX will not handle the input and will return False when 
        'GetInput or PeekInput functions are called.

        'return false to allow PinballX to process input
        'return true to consume the input and prevent PinballX for seeing it
        Return False
    End Function

    ''' <summary>
    ''' Stops the worker the same way LaunchThread does, then releases both drivers.
    ''' </summary>
    Public Sub Event_App_Exit()
        ' Exit Tread write we are Closing
        If _Thread IsNot Nothing Then
            DoExitThread = True

            While (_Thread.IsAlive)
                DoExitThread = True
                Thread.Sleep(10)
            End While
        End If
        LedWiz.Shutdown()
        LedWiz.Dispose()
        PDrive.Dispose()
    End Sub

    Public Sub Event_GameSelect(ByVal InfoPtr As IntPtr)

        'periodically called as the game selection changes in the wheel display

        'To read information about the data:
        Dim GameInfo As PlugInInfo_1
        GameInfo = CType(Marshal.PtrToStructure(InfoPtr, GameInfo.GetType), PlugInInfo_1)


        ' While attract mode is running, wheel changes play the attract list instead of the normal
        ' selection list.
        If RunningAttract Then

            LaunchThread(Commands_Select_Attract)

        Else

            LaunchThread(Commands_Select)

        End If

    End Sub

    ''' <summary>
    ''' Plays the launch list and returns True. The game info is read but not used.
    ''' </summary>
    Public Function Event_GameRun(ByVal InfoPtr As IntPtr) As Boolean

        ' Launch The started Command
        'To read information about the data:
        Dim GameInfo As PlugInInfo_1
        GameInfo = CType(Marshal.PtrToStructure(InfoPtr, GameInfo.GetType), PlugInInfo_1)
        LaunchThread(Commands_Launch)
        Return True
    End Function


    ''' <summary>
    ''' Stops the worker and shuts down both drivers, then returns the host's Parameters string
    ''' unchanged.
    ''' </summary>
    Public Function Event_Parameters(ByVal InfoPtr As IntPtr) As String
        Dim GameInfo As PlugInInfo_1
        GameInfo = CType(Marshal.PtrToStructure(InfoPtr, GameInfo.GetType), PlugInInfo_1)


        Dim ParamStr As String

        ParamStr = GameInfo.Parameters


        ' Exit Tread write we are Closing
        If _Thread IsNot Nothing Then
            DoExitThread = True

            While (_Thread.IsAlive)
                DoExitThread = True
                Thread.Sleep(10)
            End While
        End If

        LedWiz.Shutdown()
        PDrive.Shutdown()

        'return the parameters you'd like to append to the program command-line in the XML file.
        Return ParamStr

    End Function

    Public Sub Event_GameExit(ByVal InfoPtr As IntPtr)

        Dim GameInfo As PlugInInfo_1
        GameInfo = CType(Marshal.PtrToStructure(InfoPtr, GameInfo.GetType), PlugInInfo_1)

        ' Or is not short-circuiting, so both drivers are re-initialized. The selection list plays
        ' again if at least one succeeds.
        If LedWiz.Initialize() = True Or PDrive.Initialize() > 0 Then
            LaunchThread(Commands_Select)

        End If


    End Sub


    ''' <summary>
    ''' Type 1 only sets the attract flag, and the attract list starts on the next game selection.
    ''' Type 2 clears the flag and replays the normal selection list at once.
    ''' </summary>
    Public Function Event_ScreenSaver(ByVal Type As Integer) As Boolean
        Select Case Type
            Case 1
                'Attract Mode Started
                RunningAttract = True

            Case 2
                'Attract Mode Stopped.
                RunningAttract = False
                LaunchThread(Commands_Select)

        End Select

        'return false would disable ScreenSaver... to Prevent False Starts
        Return True
    End Function

    '================================================================
    'Standard Dispose
    '================================================================
    Public Sub Dispose()
        'will cause Dispose(disposing as Boolean) below to be called
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        'will be called just before PinballX exits

        If Not disposed Then

        End If
        ' Marks the instance as disposed on every call. Repeated calls have no further effect.
        disposed = True
    End Sub

    '================================================================
    'Plugin Description fields... self-explanatory
    '================================================================
    Public ReadOnly Property Name() As String
        Get
            Return "LED Plugin"
        End Get
    End Property
    Public ReadOnly Property Version() As String
        Get
            Return "1"
        End Get
    End Property
    Public ReadOnly Property Author() As String
        Get
            Return "Alex Morgan"
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return "LED Plugin"
        End Get
    End Property
    Public ReadOnly Property PluginVersion() As String
        Get
            Return "1"
        End Get
    End Property


End Class
