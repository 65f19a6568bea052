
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
        ' Its own home: Mono's registry and the file dialog's start folder (Desktop) are found there.
        Info.EnvironmentVariables("HOME") = Folder
        Directory.CreateDirectory(Path.Combine(Folder, "Desktop"))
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

    ''' <summary>
    ''' Presses the button with this text on the next message box, and on as many more as Count
    ''' says; the result counts those pressed.
    ''' </summary>
    Public Function Answer(ByVal ButtonText As String, Optional ByVal Count As Integer = 1) As StrongBox(Of Integer)
        Dim Answered As New StrongBox(Of Integer)
        Dim Press As Action(Of Form) = Nothing
        Press = Sub(F)
                    Answered.Value += 1
                    If Answered.Value < Count Then WhenOpen("MessageBoxForm", Press)
                    F.Controls.OfType(Of Button)().First(Function(B) B.Text = ButtonText).PerformClick()
                End Sub
        WhenOpen("MessageBoxForm", Press)
        Return Answered
    End Function

    ''' <summary>Chooses this file in the next open-file dialog (Mono's: its file name box and Open button).</summary>
    Public Sub ChooseFile(ByVal Dialog As OpenFileDialog, ByVal FileName As String)
        WhenOpen("DialogForm", Sub(F)
                                   Dim Field As Func(Of String, Object) = Function(N) GetType(FileDialog).GetField(N, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Dialog)
                                   CType(Field("fileNameComboBox"), ComboBox).Text = FileName
                                   CType(Field("openSaveButton"), Button).PerformClick()
                               End Sub)
    End Sub

    ''' <summary>Picks this entry in the next list dialog (Form2) and presses Select.</summary>
    Public Sub PickInList(ByVal Item As String, Optional ByVal Offered As List(Of String) = Nothing)
        WhenOpen("Form2", Sub(F)
                              Dim Dialog As Form2 = F
                              If Offered IsNot Nothing Then Offered.AddRange(Dialog.ListBox1.Items.Cast(Of String)())
                              Dialog.ListBox1.SelectedItem = Item
                              Dialog.Button1.PerformClick()
                          End Sub)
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
            "LaunchBeforeEnabled=True", "LaunchBeforeExecutable=" & Root() & "\Before.exe", "LaunchBeforeParameters=[TABLEFILE]", "LaunchBeforeWorkingPath=" & Root(),
            "LaunchAfterEnabled=True", "LaunchAfterExecutable=" & Root() & "\After.exe", "LaunchAfterParameters=-path ""[TABLEPATH]""", "LaunchAfterWorkingPath=" & Root(),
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
