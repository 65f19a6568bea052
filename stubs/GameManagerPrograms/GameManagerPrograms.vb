' Stand-in for the outside programs that the game-list editor (001_GameManager) starts. Copy this
' exe under the name of the program it plays; what it does follows from its own file name:
'   7za.exe      the 7-Zip command line: hands the same command to Debian's 7za (p7zip), with the
'                Windows paths turned into this system's.
'   cmd.exe      the command interpreter, for "cmd.exe /c file.bat": runs the batch file's lines
'                (drive switch lines are skipped, "cd" changes the folder, %% is %).
'   pinballx.exe the front end, for -createvideos and -createvideosall: logs its arguments to
'                pinballx.log beside it and writes an empty placeholder video where the front end
'                would put each one (MEDIA\<system>\<Table|Backglass|DMD|Topper> Videos\<game>.mp4).
'   any other    an emulator or helper program: logs its folder and arguments to <name>.log beside it.
Module Program
    ' Started as "folder\name.exe", the runtime keeps the backslash in the program's own path.
    Private ReadOnly Self As String = Replace(Reflection.Assembly.GetEntryAssembly().Location, "\", "/")
    Private ReadOnly Here As String = Path.GetDirectoryName(Self)

    Function Main(ByVal Args() As String) As Integer
        Dim Name As String = Path.GetFileNameWithoutExtension(Self)
        Select Case LCase(Name)
            Case "7za"
                Return Run("7za", String.Join(" ", Args.Select(Function(A) """" & Replace(A, "\", "/") & """")))
            Case "cmd"
                Return RunBatch(Args(Args.Length - 1))
            Case "pinballx"
                Log(Name, Args)
                CreateVideos(Args)
                Return 0
            Case Else
                Log(Name, Args)
                Return 0
        End Select
    End Function

    Private Sub Log(ByVal Name As String, ByVal Args() As String)
        File.AppendAllText(Path.Combine(Here, Name & ".log"), Directory.GetCurrentDirectory() & " |" & String.Join("|", Args) & Environment.NewLine)
    End Sub

    Private Function Run(ByVal Program As String, ByVal Arguments As String) As Integer
        Dim Info As New ProcessStartInfo(Program, Arguments)
        Info.UseShellExecute = False
        Using P As Process = Process.Start(Info)
            P.WaitForExit()
            Return P.ExitCode
        End Using
    End Function

    Private Function RunBatch(ByVal BatchFile As String) As Integer
        Dim Result As Integer = 0
        For Each Line As String In File.ReadAllLines(BatchFile)
            Line = Trim(Replace(Line, "%%", "%"))
            If Line.Length <= 2 Then Continue For
            If LCase(Line).StartsWith("cd ") Then
                Directory.SetCurrentDirectory(Replace(Mid(Line, 4).Trim(), """", ""))
                Continue For
            End If
            Dim Program As String = Split(Line, " ")(0)
            If Line.StartsWith("""") Then Program = Split(Line, """")(1)
            Result = Run(Replace(Program, "\", "/"), Mid(Line, Len(Program) + If(Line.StartsWith(""""), 3, 1)).Trim())
        Next
        Return Result
    End Function

    ''' <summary>
    ''' -createvideos Table Description System Overwrite: the playfield and backglass videos of one game.
    ''' -createvideosall game description System Overwrite CustomList p.. b.. d.. t..: the chosen
    ''' kinds for every game of the system's list (or the custom list).
    ''' </summary>
    Private Sub CreateVideos(ByVal Args() As String)
        Dim Kinds As New List(Of String)
        Dim Games As New List(Of String)
        If Args(0) = "-createvideos" Then
            Kinds.AddRange({"Table", "Backglass"})
            Games.Add(Args(2))
        ElseIf Args(0) = "-createvideosall" Then
            For Each Kind In {"p:Table", "b:Backglass", "d:DMD", "t:Topper"}
                If Args.Contains(Split(Kind, ":")(0) & "true") Then Kinds.Add(Split(Kind, ":")(1))
            Next
            Dim List As String = If(Args(5) = "", Args(3), Args(5))
            Dim Database As XElement = XElement.Load(Path.Combine(Here, "Databases", Args(3), List & ".xml"))
            Games.AddRange(Database.Elements("Game").Select(Function(G) G.Element("GameName").Value))
        Else
            Return
        End If
        For Each Game In Games
            For Each Kind In Kinds
                Dim Folder As String = Path.Combine(Here, "MEDIA", Args(3), Kind & " Videos")
                Directory.CreateDirectory(Folder)
                Dim Video As String = Path.Combine(Folder, Game & ".mp4")
                If File.Exists(Video) = False Or LCase(Args(4)) = "true" Then File.WriteAllBytes(Video, {})
            Next
        Next
    End Sub
End Module
