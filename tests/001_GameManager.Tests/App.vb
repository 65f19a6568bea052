Imports System.Runtime.CompilerServices

''' <summary>
''' The program finds its files beside its exe (Application.StartupPath, from the command line).
''' So each test that needs an application folder runs again in a child process started from a
''' copy of this folder, where it lays out the folder it needs.
''' </summary>
Public Module App
    Private InChild As Boolean

    <STAThread>
    Public Function Main(ByVal Args() As String) As Integer
        InChild = True
        Try
            Dim Test As Object = Activator.CreateInstance(Type.GetType(Args(0)))
            Test.GetType().GetMethod(Args(1)).Invoke(Test, Nothing)
            Return 0
        Catch ex As Reflection.TargetInvocationException
            Console.Error.WriteLine(ex.InnerException.ToString())
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' In the test runner: runs the calling test in its own application folder and fails with its
    ''' error; returns True there. In that folder it returns False and the test goes on.
    ''' </summary>
    Public Function RanInAppFolder(ByVal Test As Object, <CallerMemberName> Optional ByVal Name As String = "") As Boolean
        If InChild Then Return False
        Dim Here As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "GameManager Tests " & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        For Each F As String In Directory.GetFiles(Here)
            File.Copy(F, Path.Combine(Folder, Path.GetFileName(F)))
        Next
        Dim Info As New ProcessStartInfo("mono", "--debug """ & Path.Combine(Folder, "GameManager.Tests.exe") & """ " & Test.GetType().FullName & " " & Name)
        Info.UseShellExecute = False
        Info.RedirectStandardError = True
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim Child As Process = Process.Start(Info)
        Dim Errors As Threading.Tasks.Task(Of String) = Child.StandardError.ReadToEndAsync()
        If Child.WaitForExit(60000) = False Then Child.Kill()
        Child.WaitForExit()
        Directory.Delete(Folder, True)
        Assert.True(Child.ExitCode = 0, Name & " failed in its application folder:" & vbNewLine & Errors.Result)
        Return True
    End Function

    ''' <summary>
    ''' Runs Action on the next form of this type name that opens (a dialog shown modally, whose
    ''' own message loop runs the timer).
    ''' </summary>
    Public Sub WhenOpen(ByVal FormType As String, ByVal Action As Action(Of Form))
        Dim T As New Timer With {.Interval = 20}
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms
                                   If F.GetType().Name = FormType AndAlso F.Visible Then
                                       T.Stop()
                                       Action(F)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        T.Start()
    End Sub

    ''' <summary>Presses the button with this text on the next message box.</summary>
    Public Sub Answer(ByVal ButtonText As String)
        WhenOpen("MessageBoxForm", Sub(F) F.Controls.OfType(Of Button)().First(Function(B) B.Text = ButtonText).PerformClick())
    End Sub

    Public Function Root() As String
        Return Application.StartupPath
    End Function

    ''' <summary>
    ''' An application folder: Config\PinballX.ini (CRLF lines, as the front end writes it) with
    ''' Visual Pinball, Future Pinball and a MAME system, a media folder under both spellings the
    ''' code uses, and a database for each given system.
    ''' </summary>
    Public Sub MakeAppFolder(ByVal ParamArray Databases() As String)
        Directory.CreateDirectory(Root() & "\Config")
        Directory.CreateDirectory(Root() & "\MEDIA")
        Process.Start("ln", "-s MEDIA """ & Root() & "/Media""").WaitForExit()
        Directory.CreateDirectory(Root() & "\Tables")
        Directory.CreateDirectory(Root() & "\VP\VPinMAME\roms")
        File.WriteAllText(Root() & "\Config\PinballX.ini", Join({
            "[VisualPinball]", "TablePath=" & Root() & "\Tables", "WorkingPath=" & Root() & "\VP",
            "Executable=" & Root() & "\Emulator.exe", "Parameters=-play ""[TABLEPATH]\[TABLEFILE]""",
            "[FuturePinball]", "TablePath=" & Root() & "\FP",
            "[System_1]", "Name=MAME", "TablePath=" & Root() & "\MAME", ""}, vbCrLf))
        For i As Integer = 0 To Databases.Length - 1 Step 2
            Directory.CreateDirectory(Path.GetDirectoryName(Root() & "/Databases/" & Databases(i)))
            File.WriteAllText(Root() & "/Databases/" & Databases(i), Databases(i + 1))
        Next
    End Sub

    ''' <summary>The main window, shown, as the program starts it.</summary>
    Public Function OpenMainWindow() As Form1
        Dim Window As Form1 = Game_Manager.My.MyProject.Forms.Form1
        Window.Show()
        Application.DoEvents()
        Return Window
    End Function

    Public Function Rows(ByVal Window As Form1) As List(Of UserControl1)
        Return Window.PanelList.Controls.OfType(Of UserControl1)().ToList()
    End Function
End Module
