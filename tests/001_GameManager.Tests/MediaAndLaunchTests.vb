''' <summary>
''' Exercises the per-game row of the main window. The row imports media into the MEDIA folders,
''' reuses instruction cards, picks a table from the Tables folder, launches a table with its
''' emulator, imports tables and ROMs from archives, and has the front end make videos. Each test
''' returns at once when RanInAppFolder is true. Otherwise it builds an application folder holding a
''' two-game Visual Pinball list and opens the main window. Every dialog is set up through
''' ChooseFile, Answer, PickInList or WhenOpen before the click that raises it. Tests that start
''' programs call AddPrograms first and then judge each run by the .log file named after the program
''' that was started.
''' </summary>
Public Class MediaAndLaunchTests
    ''' <summary>
    ''' The tests take row 0 as Twilight Zone and row 1 as Attack from Mars. Media are filed under
    ''' the GameName, for example "Twilight Zone (Bally 1993).png", and tables are found by the
    ''' RomName, for example TZ.vpx.
    ''' </summary>
    Private Const TwoGames As String = "<GameList>" &
        "<Game><RomName>TZ</RomName><GameName>Twilight Zone (Bally 1993)</GameName></Game>" &
        "<Game><RomName>AFM</RomName><GameName>Attack from Mars (Bally 1995)</GameName></Game></GameList>"

    ''' <summary>The stand-in programs where the code looks for them: in the application folder, and cmd.exe on the PATH.</summary>
    Private Sub AddPrograms()
        ' One program is copied under six names, so each name the code starts leaves its own log,
        ' such as Emulator.log or Before.log.
        For Each Name As String In {"7za", "cmd", "pinballx", "Emulator", "Before", "After"}
            File.Copy(Root() & "/GameManagerPrograms.exe", Root() & "/" & Name & ".exe")
            ' The copies need the execute bit. The ":" separator used for PATH below shows these
            ' tests expect a Unix-style host.
            Process.Start("chmod", "+x """ & Root() & "/" & Name & ".exe""").WaitForExit()
        Next
        ' Root goes in front of the existing PATH, so 7za and cmd started by bare name resolve to
        ' the copies. The change lasts for the rest of the process.
        Environment.SetEnvironmentVariable("PATH", Root() & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>
    ''' Creates the parent folder first and returns the path, so a call can sit inline as an
    ''' argument, as in ChooseFile(..., Made(...)).
    ''' </summary>
    Private Function Made(ByVal FileName As String, Optional ByVal Text As String = "x") As String
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllText(FileName, Text)
        Return FileName
    End Function

    Private Function Zip(ByVal Archive As String, ByVal ParamArray Files() As String) As String
        ' "a" adds the files and -bd turns off the progress display. Joining on `" "` quotes every
        ' path separately, so two files give: a -bd "X.7z" "f1" "f2". WaitForExit makes sure the
        ' archive exists before the path is returned.
        Process.Start("7za", "a -bd """ & Archive & """ """ & String.Join(""" """, Files) & """").WaitForExit()
        Return Archive
    End Function

    <Fact>
    Public Sub ImportedMediaLandInTheMediaFolders()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", TwoGames)
        Dim Window As Form1 = OpenMainWindow()
        Dim Row As UserControl1 = Rows(Window)(0)
        Dim Wheel As String = Root() & "/import/wheel.png"
        Directory.CreateDirectory(Root() & "/import")
        ' An 84×42 source is used, so the 20-pixel width asserted below shows that the row
        ' displays a resized preview, not the raw image.
        Using Image As New Bitmap(84, 42)
            Image.Save(Wheel, Imaging.ImageFormat.Png)
        End Using
        ' The import type is chosen before the click. It decides the target folder, here Wheel
        ' Images, while the file takes the description as its name and keeps the source's
        ' extension.
        Row.DropImport.SelectedItem = "Wheel"
        ChooseFile(Window.OpenFileDialog1, Wheel)
        Row.cmdImport.PerformClick()
        Assert.True(File.Exists(Root() & "/MEDIA/Visual Pinball/Wheel Images/Twilight Zone (Bally 1993).png"))
        Assert.Equal(20, Row.PictureBox1.Image.Width)
        Row.DropImport.SelectedItem = "Playfield"
        ChooseFile(Window.OpenFileDialog1, Made(Root() & "/import/table.mp4", "video"))
        Row.cmdImport.PerformClick()
        Assert.Equal("video", File.ReadAllText(Root() & "/MEDIA/Visual Pinball/Table Videos/Twilight Zone (Bally 1993).mp4"))
        ' After Wheel and Playfield are imported, the label lists only the remaining types, in
        ' this fixed order.
        Assert.Equal("Missing: Backglass, Audio, Launch Audio, Flyer, Instructions, DMD, Topper, Real DMD", Row.lblMissing.Text)

        ' An existing file is only replaced when the user agrees.
        Made(Root() & "/import/table.mp4", "other video")
        ChooseFile(Window.OpenFileDialog1, Root() & "/import/table.mp4")
        ' The Cancel answer is queued before the click that shows the overwrite prompt, so the old
        ' "video" content must survive.
        Dim Asked = Answer("Cancel")
        Row.cmdImport.PerformClick()
        Assert.Equal(1, Asked.Value)
        Assert.Equal("video", File.ReadAllText(Root() & "/MEDIA/Visual Pinball/Table Videos/Twilight Zone (Bally 1993).mp4"))
    End Sub

    <Fact>
    Public Sub InstructionCardsAreReusedUnderTheGamesName()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", Replace(TwoGames, "Attack from Mars (Bally 1995)", "AC/DC (Stern 2012)"))
        ' A card and its numbered page. Picking "Funhouse" must bring both across, and the list
        ' offers only the base name, not "Funhouse 1".
        Made(Root() & "/MEDIA/Instruction Cards/Funhouse.png", "card")
        Made(Root() & "/MEDIA/Instruction Cards/Funhouse 1.png", "card 1")
        Dim Window As Form1 = OpenMainWindow()
        Dim Row As UserControl1 = Rows(Window)(0)
        Row.DropImport.SelectedItem = "Instructions"
        Dim Offered As New List(Of String)
        PickInList("Funhouse", Offered)
        Row.cmdImport.PerformClick()
        Assert.Equal({"Funhouse"}, Offered)
        Assert.Equal("card", File.ReadAllText(Root() & "/MEDIA/Instruction Cards/Twilight Zone (Bally 1993).png"))
        Assert.Equal("card 1", File.ReadAllText(Root() & "/MEDIA/Instruction Cards/Twilight Zone (Bally 1993) 1.png"))
        Assert.DoesNotContain("Instructions", Row.lblMissing.Text)

        ' A description with a character no file name can hold gives the cards its name without it.
        Row = Rows(Window)(1)
        Row.DropImport.SelectedItem = "Instructions"
        PickInList("Funhouse")
        Row.cmdImport.PerformClick()
        ' "AC/DC" cannot be a file name, so the slash is dropped and the page keeps its " 1"
        ' suffix: "ACDC (Stern 2012) 1.png".
        Assert.Equal("card 1", File.ReadAllText(Root() & "/MEDIA/Instruction Cards/ACDC (Stern 2012) 1.png"))
    End Sub

    <Fact>
    Public Sub TableFileIsPickedFromTheTableFolder()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", TwoGames)
        ' The expected list is {"AFM", "Medieval Madness", "TZ"}. It is sorted, TZ appears once
        ' although TZ.vpx and TZ.vbs both exist, and the subfolder is offered by its own name.
        Made(Root() & "/Tables/TZ.vpx")
        Made(Root() & "/Tables/TZ.vbs")
        Made(Root() & "/Tables/AFM.zip")
        Made(Root() & "/Tables/Medieval Madness/MM.vpx")
        Dim Window As Form1 = OpenMainWindow()
        ' cmdAdd appends a third row, which is why Rows(Window)(2) is the new one.
        Window.cmdAdd.PerformClick()
        Dim Row As UserControl1 = Rows(Window)(2)
        Dim Offered As New List(Of String)
        PickInList("Medieval Madness", Offered)
        Row.Button1.PerformClick()
        Assert.Equal({"AFM", "Medieval Madness", "TZ"}, Offered)
        Assert.Equal("Medieval Madness", Row.txtGame.Text)
        ' Picking the table fills both the game field and the description with the same name.
        Assert.Equal("Medieval Madness", Row.txtDesc.Text)
    End Sub

    <Fact>
    Public Sub LaunchStartsTheTableWithItsEmulator()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", TwoGames)
        AddPrograms()
        Made(Root() & "/Tables/TZ.vpx")
        Made(Root() & "/zip/Attack from Mars.vpx")
        Zip(Root() & "/Tables/AFM.zip", Root() & "/zip/Attack from Mars.vpx")
        Dim Window As Form1 = OpenMainWindow()
        LaunchFile(Rows(Window)(0))
        ' The asserts expect each log to hold the program's working folder and then its arguments,
        ' each after a "|". The emulator runs in Root/VP with -play and a backslash path to the
        ' table.
        Assert.Equal(Root() & "/VP |-play|" & Root() & "\Tables\TZ.vpx", File.ReadAllText(Root() & "/Emulator.log").Trim())
        Assert.Equal(Root() & " |TZ.vpx", File.ReadAllText(Root() & "/Before.log").Trim())
        Assert.Equal(Root() & " |-path|" & Root() & "\Tables", File.ReadAllText(Root() & "/After.log").Trim())

        File.Delete(Root() & "/Emulator.log")
        LaunchFile(Rows(Window)(1))
        ' AFM has only AFM.zip, so the table is unpacked into the temp folder's Unzipped7-Zip
        ' folder and the emulator is given that path.
        Assert.Equal(Root() & "/VP |-play|" & Path.GetTempPath() & "Unzipped7-Zip\Attack from Mars.vpx", File.ReadAllText(Root() & "/Emulator.log").Trim())

        ' A table that is nowhere to be found is reported, and nothing is started.
        File.Delete(Root() & "/Tables/TZ.vpx")
        ' Before.log is removed first, so its absence afterwards shows the before-launch program
        ' was never started.
        File.Delete(Root() & "/Before.log")
        Dim Reported = Answer("OK", 2)
        LaunchFile(Rows(Window)(0))
        Assert.Equal(1, Reported.Value)
        Assert.False(File.Exists(Root() & "/Before.log"))
    End Sub

    <Fact>
    Public Sub TablesAndROMsAreImportedFromArchives()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", TwoGames)
        AddPrograms()
        Made(Root() & "/new/New Table.vpx", "table")
        Made(Root() & "/new/New Table.directb2s", "backglass")
        ' One .7z holds both the table and its backglass. Importing it must unpack both into
        ' Tables and rename the row's game to "New Table".
        Dim Archive As String = Zip(Root() & "/download/New Table.7z", Root() & "/new/New Table.vpx", Root() & "/new/New Table.directb2s")
        Dim Rom As String = Zip(Root() & "/download/tz_92.zip", Root() & "/new/New Table.vpx")
        Dim Window As Form1 = OpenMainWindow()
        Dim Row As UserControl1 = Rows(Window)(0)
        ChooseFile(Window.OpenFileDialog1, Archive)
        Row.cmdImportTable.PerformClick()
        Assert.Equal("table", File.ReadAllText(Root() & "/Tables/New Table.vpx"))
        Assert.Equal("backglass", File.ReadAllText(Root() & "/Tables/New Table.directb2s"))
        Assert.Equal("New Table", Row.txtGame.Text)
        ' The new table name is a change, saved first.
        Answer("Yes")
        ChooseFile(Window.OpenFileDialog1, Rom)
        Row.CmdImpRom.PerformClick()
        ' The ROM archive is copied, not unpacked, into VP/VPinMAME/roms under its own name.
        Assert.True(File.Exists(Root() & "/VP/VPinMAME/roms/tz_92.zip"))
        ' The "Yes" to the save prompt is what writes the new RomName into the database XML.
        Assert.Contains("<RomName>New Table</RomName>", File.ReadAllText(Root() & "/Databases/Visual Pinball/Visual Pinball.xml"))
    End Sub

    <Fact>
    Public Sub VideosAreMadeByTheFrontEnd()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", TwoGames)
        AddPrograms()
        Dim Window As Form1 = OpenMainWindow()
        Dim Row As UserControl1 = Rows(Window)(0)
        ' Without ffmpeg.exe beside the program nothing is made.
        Dim Reported = Answer("OK")
        CreateVideos(Row)
        Assert.Equal(1, Reported.Value)
        Assert.False(File.Exists(Root() & "/pinballx.log"))

        ' Only the file's presence is needed; its content is the default "x".
        Made(Root() & "/ffmpeg.exe")
        Answer("Yes")
        CreateVideos(Row)
        ' The single-game run passes the RomName, the description, the system and True to
        ' pinballx. Afterwards the Playfield gap is gone from the missing list.
        Assert.Equal(Root() & " |-createvideos|TZ|Twilight Zone (Bally 1993)|Visual Pinball|True", File.ReadAllText(Root() & "/pinballx.log").Trim())
        Assert.StartsWith("Missing: Wheel, Audio", Row.lblMissing.Text)
        Assert.False(File.Exists(Root() & "/tmplaunch.bat"))

        File.Delete(Root() & "/pinballx.log")
        ' The handler is registered before cmdVideos is clicked. It ticks chkd and presses Go
        ' inside the video window.
        WhenOpen("FormVideo", Sub(F)
                                  Dim Videos As FormVideo = F
                                  Videos.chkd.Checked = True
                                  Videos.cmdGo.PerformClick()
                              End Sub)
        Window.cmdVideos.PerformClick()
        ' The all-games run passes placeholders "game" and "description" with False, then one flag
        ' per video type. Only chkd was ticked, yet the flags read ptrue, btrue, dtrue and tfalse.
        Assert.Equal(Root() & " |-createvideosall|game|description|Visual Pinball|False||ptrue|btrue|dtrue|tfalse", File.ReadAllText(Root() & "/pinballx.log").Trim())
        Assert.True(File.Exists(Root() & "/MEDIA/Visual Pinball/DMD Videos/Attack from Mars (Bally 1995).mp4"))
        Assert.False(File.Exists(Root() & "/tmplaunch.bat"))
    End Sub
End Class
