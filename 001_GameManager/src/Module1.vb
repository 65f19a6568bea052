Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Threading

Module Module1
    Public GlobalWC As New WebClient
    Public Reg As New CRegistry
    ''' <summary>
    ''' VPinMAMERomPath2 is the destination folder for ROM imports, and MakeUserControl1Copy shows
    ''' the ROM import button only when it is non-empty.
    ''' </summary>
    Public VPinMAMERomPath As String = ""
    Public VPinMAMERomPath2 As String = ""
    ''' <summary>
    ''' When True, ValidateGame and the playfield import use the "Table Videos Desktop" and "Table
    ''' Images Desktop" folders instead of the cabinet folders.
    ''' </summary>
    Public DesktopMode As Boolean = False
    Public ControlToDelete As UserControl1 = Nothing
    Public ControlToDeleteName As String = ""
    Public ControlToDeleteGroup As UserControl2 = Nothing

    ''' <summary>
    ''' Result of the Form2 picker: an empty string means nothing was chosen. In online mode it
    ''' holds the remote file name, and Thread_DownloadMedia may rewrite it while fetching numbered
    ''' instruction pages.
    ''' </summary>
    Public SelecteFile As String = ""
    ''' <summary>
    ''' When set, LoadRom resets the ROM button text to "ROM" and clears the flag again.
    ''' </summary>
    Public ClearFile As Boolean = False
    Public LastWindowState As FormWindowState = FormWindowState.Normal
    Public CachedListsIndex As New ArrayList
    Public CachedListsList As New ArrayList
    ''' <summary>
    ''' File-name lookup cache shared by FindFileExists and FindFileMatch. ArrFileMatchNames holds
    ''' one "directory|" key per scanned folder, in the order the folders were first scanned.
    ''' ArrFileMatchFiles and ArrFileMatchFilesForSearching hold, at the same positions, that
    ''' folder's sorted lowercase file names and its sorted fuzzy-search keys. Every import clears
    ''' all six members, so the next lookup rescans the folder and sees newly written files.
    ''' </summary>
    Public ArrFileMatchFiles As New ArrayList
    Public ArrFileMatchFilesForSearching As New ArrayList
    Public ArrFileMatchNames As New ArrayList
    ''' <summary>
    ''' Sorted copy of ArrFileMatchNames, searched with Array.BinarySearch; it is rebuilt each time
    ''' a folder is added to the cache.
    ''' </summary>
    Public ArrFileMatchNamesStr() As String = {}
    ''' <summary>
    ''' Scratch array of "key &amp; vbNullChar &amp; insertionIndex" strings, sorted alongside
    ''' ArrFileMatchNamesStr and used only to build ArrFileMatchNamesIndex.
    ''' </summary>
    Public ArrFileMatchNamesStrIndex() As String = {}
    ''' <summary>
    ''' Maps a position in the sorted ArrFileMatchNamesStr back to the insertion position in
    ''' ArrFileMatchFiles and ArrFileMatchFilesForSearching.
    ''' </summary>
    Public ArrFileMatchNamesIndex() As Integer = {}
    Public EnableFileMatching As Boolean
    ''' <summary>
    ''' Checked after each item of the "- All Online -" batch in ImportFile_, and stops the batch
    ''' when True.
    ''' </summary>
    Public BandWidthExceeded As Boolean
    ''' <summary>
    ''' Selects the "Real DMD Color" media folders instead of the "Real DMD" ones in ValidateGame
    ''' and in the Real DMD import.
    ''' </summary>
    Public XDMD_EnableColor As Boolean
    ''' <summary>
    ''' Parallel to VPinMAMEListInternal: the entry at index i here is what the picker returns, and
    ''' entry i there carries the ROM text after its "--||==" separator.
    ''' </summary>
    Public VPinMAMEList() As String
    Public VPinMAMEListInternal() As String
    ''' <summary>
    ''' Pending unsaved edits. Imports, launches and video creation first get these saved or
    ''' discarded.
    ''' </summary>
    Public ChangesMade As Boolean
    Public ChangesMadeNotComplete As Boolean
    Public INI As inireadernet
    ''' <summary>
    ''' LastSysSection is used both as the media sub-folder name under Media and as the section
    ''' passed to SaveSystem. LastSysIniSection is the INI section read for "SystemType".
    ''' </summary>
    Public LastSys As String
    Public LastSysFolderName As String
    Public LastSysIndex As Integer
    Public LastSysSection As String
    Public LastSysIniSection As String
    Public Form1Ref As Form1
    ''' <summary>
    ''' Declared with indices 0 to 3. LaunchFile scans every entry for a matching RomName and
    ''' GameName pair.
    ''' </summary>
    Public GameList(3) As _GameList
    ''' <summary>
    ''' Indexed by the value Form2 leaves in SelecteFile when LoadDescriptions_ runs.
    ''' </summary>
    Public IPDBList(2000) As IPDBGameInfo
    ''' <summary>
    ''' Remote folder sent as the "folder" query parameter. ImportFile resets it at the start, and
    ''' Thread_DownloadMedia overwrites it while fetching extra flyer pages.
    ''' </summary>
    Public LastOnlineFolder As String
    ''' <summary>
    ''' Semicolon-separated extensions without dots (for example "png;jpg"). ImportFile gives up on
    ''' an online import when this is empty.
    ''' </summary>
    Public OnlineExtensions As String
    ''' <summary>
    ''' Chooses between the local file-dialog path and the online download path in ImportFile.
    ''' </summary>
    Public EnableOnlineMode As Boolean
    ''' <summary>
    ''' Filled in just before Form2.loadform is called in online mode, from the description,
    ''' manufacturer and game text boxes.
    ''' </summary>
    Public SelectedGameDescription As String
    Public SelectedGameName As String
    Public PinballArcadeInterfaceVersion As Integer
    ''' <summary>
    ''' Batch overwrite state for "- All Online -". SetOverWriteFiles records that the overwrite
    ''' question has been settled, OverWriteFiles holds the answer, and CancelOverWriteFiles ends
    ''' the batch loop in ImportFile_.
    ''' </summary>
    Public OverWriteFiles As Boolean
    Public CancelOverWriteFiles As Boolean
    Public SetOverWriteFiles As Boolean

    ''' <summary>
    ''' One game-database record. LoadDescriptions_ copies Name, Manufacturer, GameType and Year
    ''' from it into the editor's text boxes.
    ''' </summary>
    Public Structure IPDBGameInfo
        Public Name As String
        Public Manufacturer As String
        Public GameType As String
        Public Year As String
        Public Rating As String
        Public MatchString As String
    End Structure
    ''' <summary>
    ''' Per-game record. LaunchFile reads RomName and GameName to find the game, System as the INI
    ''' section holding launch settings, the Stripped names for fuzzy table lookup, and Custom to
    ''' decide whether an unresolved table name is still launched.
    ''' </summary>
    Public Structure _GameList
        Dim Alpha As Integer
        Dim Scale As Double
        Dim Y As Double
        Dim Video As String
        Dim Audio As String
        Dim LaunchAudio As String
        Dim StrippedGameName As String
        Dim StrippedRomName As String
        Dim Wheel As String
        Dim BackGlass As String
        Dim DMD As String
        Dim Topper_Image As String
        Dim System As String
        Dim SystemFolder As String
        Dim GameName As String
        Dim RomName As String
        Dim Flyer() As String
        Dim Instructions As String
        Dim year As String
        Dim Manufacturer As String
        Dim Custom As Boolean
        Dim GamePlayVideo As String
        Dim TutorialVideo As String
        Dim CustomList As String
        Dim HideDMD As Boolean
        Dim HideTopper As Boolean
        Dim HideBackglass As Boolean
        Dim Rating As Integer
        Dim Enabled As Boolean
        Dim Type As String
        Dim ROM As String
        Dim Grid As String
        Dim SendKeysOnStart As String
        Dim SendKeysOnExit As String
        Dim AlternateExe As String
    End Structure
    ''' <summary>
    ''' Plain import of one media kind: no instruction-card or flyer handling, and not part of an
    ''' automatic batch.
    ''' </summary>
    Public Sub ImportFile(AssetType As String, Filter As String, DesFolder As String, Ref As UserControl1)
        ImportFile(AssetType, Filter, DesFolder, Ref, False, False, False)
    End Sub
    ''' <summary>
    ''' Builds one string of the platform's invalid file-name characters plus an explicit set, then
    ''' deletes every occurrence of each character in turn. For example, "Attack: From Mars?"
    ''' becomes "Attack From Mars". A name made only of such characters comes back empty.
    ''' </summary>
    Public Function ReplaceInvalidFileChars(ByVal InputString As String) As String
        Dim bad As String = New String(System.IO.Path.GetInvalidFileNameChars()) & "\/:*?<>|" & Chr(34) & Chr(8) & Chr(0)
        Dim c As Integer
        For c = 1 To Len(bad)
            InputString = Replace(InputString, Mid(bad, c, 1), "")
        Next
        Return InputString
    End Function
    ''' <summary>
    ''' Imports one media file for the game shown in Ref and names it after the sanitized
    ''' description. Offline, the source is a local file, or for instructions and flyers an existing
    ''' set picked in Form2, which is copied. Online, a remote file is picked in Form2 (or
    ''' preselected in auto mode) and downloaded on a worker thread while this thread pumps the UI.
    ''' Every path that completes clears the file-match cache so the next ValidateGame rescans.
    ''' </summary>
    Public Sub ImportFile(AssetType As String, Filter As String, DesFolder As String, Ref As UserControl1, DoInstructions As Boolean, DoFlyer As Boolean, auto As Boolean)
        If Form1Ref.LoseChangeMade(False) = False Then Exit Sub
        ' ChangesMade is cleared on both Yes and No, so No drops the pending flag without saving.
        ' Only Cancel leaves the import.
        If ChangesMade = True Then
            Dim yn As MsgBoxResult = MsgBox("Your changes need to be saved before continuing." & vbNewLine & vbNewLine & "Do you wish to save changes?", MsgBoxStyle.YesNoCancel, "Confirm save changes")
            If yn = MsgBoxResult.Cancel Then Exit Sub
            If yn = MsgBoxResult.Yes Then
                Form1Ref.SaveSystem(LastSysSection, LastSys)
            End If
            ChangesMade = False
        End If

        ' Cleared so a local import never leaves a remote folder or extension list from an earlier
        ' online import.
        LastOnlineFolder = ""
        OnlineExtensions = ""
        If EnableOnlineMode = False Then
            Form1Ref.OpenFileDialog1.Title = "Import " & AssetType
            Form1Ref.OpenFileDialog1.Filter = AssetType & " Files (" & Filter & ")|" & Filter
            Form1Ref.OpenFileDialog1.FileName = ""
            If DoInstructions = True Then
                Form1Ref.OpenFileDialog1.InitialDirectory = Application.StartupPath & "\MEDIA\INSTRUCTION CARDS"
            End If
            If DoFlyer = True Then
                Form1Ref.OpenFileDialog1.InitialDirectory = Application.StartupPath & "\MEDIA\FLYER IMAGES\FRONT"
            End If
            ' Only ordinary media kinds use the OS file dialog. Instruction cards and flyers are
            ' chosen through Form2 further down, from the shared folders.
            If (DoFlyer = False) And (DoInstructions = False) Then
                If Form1Ref.OpenFileDialog1.ShowDialog() = DialogResult.Cancel Then Exit Sub
                Try
                    If File.Exists(Form1Ref.OpenFileDialog1.FileName) = False Then Exit Sub
                Catch ex As Exception
                    Exit Sub
                End Try
            End If
            ' A video source moves the target from an images folder to the matching videos folder,
            ' case-insensitively. For example, "DMD Images" becomes "DMD Videos" for a .mp4.
            Dim newext As String = LCase(Replace(Path.GetExtension(Form1Ref.OpenFileDialog1.FileName), ".", ""))
            If newext = "m4v" Or newext = "mp4" Or newext = "f4v" Or newext = "avi" Then
                DesFolder = ReplaceAllCase(DesFolder, "images", "Videos")
            End If
            ' Per-system target, for example StartupPath\Media\Visual Pinball\Table Videos.
            ' Instruction cards are redirected below to a folder shared by all systems.
            DesFolder = Application.StartupPath & "\Media\" & LastSysSection & "\" & DesFolder
            If (DoInstructions = False) AndAlso (DoFlyer = False) Then
                If Directory.Exists(DesFolder) = False Then
                    Try
                        Directory.CreateDirectory(DesFolder)
                    Catch
                    End Try
                End If
            End If

            If DoInstructions = True Then
                DesFolder = Application.StartupPath & "\MEDIA\INSTRUCTION CARDS"
                If Directory.Exists(DesFolder) = False Then
                    Try
                        Directory.CreateDirectory(DesFolder)
                    Catch
                    End Try
                End If
                Form1Ref.OpenFileDialog1.InitialDirectory = Application.StartupPath & "\MEDIA\INSTRUCTION CARDS"
            End If
            If DoFlyer = True Then
                Form1Ref.OpenFileDialog1.InitialDirectory = Application.StartupPath & "\MEDIA\FLYER IMAGES"
            End If
            Dim DesFile As String
            If (DoFlyer = False) Then
                If DoInstructions = False Then
                    ' Target name is the sanitized description plus the source extension. For
                    ' example, description "Firepower (Williams 1980)" with source "fp.mp4" gives
                    ' "Firepower (Williams 1980).mp4" in DesFolder.
                    DesFile = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & Path.GetExtension(Form1Ref.OpenFileDialog1.FileName)
                    If File.Exists(DesFile) = True Then
                        If MsgBox(AssetType & " already exists." & vbNewLine & vbNewLine & "Do you wish to overwrite?", MsgBoxStyle.OkCancel, "Confirm Overwrite") = MsgBoxResult.Cancel Then Exit Sub
                    End If
                    If Directory.Exists(DesFolder) = False Then
                        Try
                            Directory.CreateDirectory(DesFolder)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                Try
                    ' Cleared before the copy so later FindFile calls cannot answer from a listing
                    ' taken before the new file existed.
                    ArrFileMatchFiles.Clear()
                    ArrFileMatchFilesForSearching.Clear()
                    ArrFileMatchNames.Clear()
                    ArrFileMatchNamesStr = {}
                    ArrFileMatchNamesStrIndex = {}
                    ArrFileMatchNamesIndex = {}
                    ' Instruction cards are copied from an existing set in the shared folder. The
                    ' base .png/.swf and numbered pages " 1" to " 20" are each copied when
                    ' present. For example, picking "Firepower" copies "Firepower 3.png" to
                    ' "<description> 3.png". A single overwrite question covers the whole set,
                    ' based only on the base file.
                    If LCase(AssetType) = LCase("Instructions") Then
                        Form2.loadform(False, False, True, False, False)
                        Form2.ShowDialog()
                        If SelecteFile = "" Then Exit Sub
                        If File.Exists(Application.StartupPath & "\MEDIA\Instruction Cards\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & ".png") Or File.Exists(Application.StartupPath & "\MEDIA\Instruction Cards\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & ".swf") Then
                            If MsgBox(AssetType & " already exists." & vbNewLine & vbNewLine & "Do you wish to overwrite?", MsgBoxStyle.OkCancel, "Confirm Overwrite") = MsgBoxResult.Cancel Then Exit Sub
                        End If
                        If File.Exists(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & ".png") Then
                            Try
                                File.Copy(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & ".png", Application.StartupPath & "\MEDIA\Instruction Cards\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & ".png", True)
                            Catch ex As Exception
                            End Try
                        End If
                        If File.Exists(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & ".swf") Then
                            Try
                                File.Copy(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & ".swf", Application.StartupPath & "\MEDIA\Instruction Cards\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & ".swf", True)
                            Catch ex As Exception
                            End Try
                        End If
                        For i = 1 To 20
                            If File.Exists(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & " " & i.ToString & ".png") Then
                                Try
                                    File.Copy(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & " " & i.ToString & ".png", Application.StartupPath & "\MEDIA\Instruction Cards\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & " " & i.ToString & ".png", True)
                                Catch ex As Exception
                                End Try
                            End If
                            If File.Exists(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & " " & i.ToString & ".swf") Then
                                Try
                                    File.Copy(Application.StartupPath & "\MEDIA\Instruction Cards\" & SelecteFile & " " & i.ToString & ".swf", Application.StartupPath & "\MEDIA\Instruction Cards\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & " " & i.ToString & ".swf", True)
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    Else
                        ' Overwrite is passed as True because an existing target was already
                        ' confirmed above.
                        File.Copy(Form1Ref.OpenFileDialog1.FileName, DesFile, True)
                        ' After a wheel import, the wheel is found again through FindFile and
                        ' shown as a thumbnail at 1/4.2 of its size. For example, a 420×300 image
                        ' becomes CInt(100)×CInt(71.43) = 100×71.
                        If LCase(AssetType) = LCase("Wheel") Then
                            Dim DesFileMatched As String = ""
                            Dim SrcDir As String = Application.StartupPath & "\Media\" & LastSysSection & "\Wheel Images\"
                            Dim WheelName As String = ReplaceInvalidFileChars(Ref.txtDesc.Text)
                            DesFileMatched = FindFile(SrcDir, WheelName, WheelName, ".png")
                            If DesFileMatched = "" Then DesFileMatched = FindFile(SrcDir, WheelName, WheelName, ".png")
                            If DesFileMatched <> "" Then
                                Try
                                    ' Decoding from an in-memory copy of the bytes keeps the
                                    ' Bitmap from holding the file open.
                                    Dim oImg As Bitmap = New Bitmap(New MemoryStream(File.ReadAllBytes(DesFileMatched)))
                                    Dim newImg As New Bitmap(CInt(oImg.Width / 4.2), CInt(oImg.Height / 4.2))
                                    Dim g As System.Drawing.Graphics = Graphics.FromImage(newImg)
                                    g.DrawImage(oImg, New Rectangle(0, 0, newImg.Width, newImg.Height))
                                    ' The previous thumbnail is disposed before being replaced, so
                                    ' its GDI resources are released at once.
                                    If Ref.PictureBox1.Image IsNot Nothing Then
                                        Ref.PictureBox1.Image.Dispose()
                                        Ref.PictureBox1.Image = Nothing
                                    End If
                                    Ref.PictureBox1.Image = newImg
                                    g.Dispose()
                                    oImg.Dispose()
                                    oImg = Nothing
                                Catch
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Only failures that escape the inner handlers reach this message. The
                    ' per-file copies above fail silently.
                    MsgBox("Error: " & vbNewLine & ex.Message)
                End Try
            Else
                ' Flyers: Form2 picks a source name, and its .jpg and .png files are copied, under
                ' the description's name, within each of the eight flyer sub-folders.
                Form2.loadform(False, True, False, False, False)
                Form2.ShowDialog()
                If SelecteFile <> "" Then
                    Dim SrcName As String = SelecteFile
                    Dim DesName As String = ReplaceInvalidFileChars(Ref.txtDesc.Text)
                    Dim FlyerFolders As New ArrayList
                    FlyerFolders.Add("Back")
                    FlyerFolders.Add("Front")
                    FlyerFolders.Add("Inside1")
                    FlyerFolders.Add("Inside2")
                    FlyerFolders.Add("Inside3")
                    FlyerFolders.Add("Inside4")
                    FlyerFolders.Add("Inside5")
                    FlyerFolders.Add("Inside6")
                    ' AskedOverwrite limits the overwrite question to one per flyer set. It is
                    ' asked at the first folder where a target .jpg or .png already exists.
                    Dim AskedOverwrite As Boolean = False
                    For Each FlyerFolder As String In FlyerFolders
                        If AskedOverwrite = False AndAlso (File.Exists(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & DesName & ".jpg") Or File.Exists(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & DesName & ".png")) Then
                            AskedOverwrite = True
                            If MsgBox(AssetType & " already exists." & vbNewLine & vbNewLine & "Do you wish to overwrite?", MsgBoxStyle.OkCancel, "Confirm Overwrite") = MsgBoxResult.Cancel Then Exit Sub
                        End If
                        If File.Exists(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & SrcName & ".jpg") Then
                            If Directory.Exists(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder) = False Then
                                Try
                                    Directory.CreateDirectory(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder)
                                Catch
                                End Try
                            End If
                            Try
                                File.Copy(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & SrcName & ".jpg", Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & DesName & ".jpg", True)
                            Catch ex As Exception
                            End Try
                        End If
                        If File.Exists(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & SrcName & ".png") Then
                            Try
                                File.Copy(Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & SrcName & ".png", Application.StartupPath & "\MEDIA\Flyer Images\" & FlyerFolder & "\" & DesName & ".png", True)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    ArrFileMatchFiles.Clear()
                    ArrFileMatchFilesForSearching.Clear()
                    ArrFileMatchNames.Clear()
                    ArrFileMatchNamesStr = {}
                    ArrFileMatchNamesStrIndex = {}
                    ArrFileMatchNamesIndex = {}
                End If
            End If


        Else
            ' Online import. The asset kind decides the remote folder and the allowed extensions.
            ' Instructions and flyers use fixed shared folders, and other kinds use
            ' "<system>\<folder>".
            Dim folder As String = ""
            If DoInstructions = True Then folder = "INSTRUCTION CARDS" : OnlineExtensions = "png;swf"
            If DoFlyer = True Then folder = "FLYER IMAGES\FRONT" : OnlineExtensions = "png;jpg"
            If DoFlyer = False And DoInstructions = False Then
                If DesFolder <> "" Then
                    folder = LastSysSection & "\" & DesFolder
                    ' SystemType 1 and 2 replace the system's own section name with the fixed
                    ' folder names shown. Any other value keeps LastSysSection.
                    Select Case INI.ReadInteger(LastSysIniSection, "SystemType", 0)
                        Case 1
                            folder = "Visual Pinball\" & DesFolder
                        Case 2
                            folder = "Future Pinball\" & DesFolder
                    End Select
                    ' Turns the dialog filter into a bare extension list, for example
                    ' "*.png;*.mp4;*.f4v" becomes "png;mp4;f4v".
                    OnlineExtensions = Replace(Filter, "*.", "")
                End If
            End If
            ' A non-instruction, non-flyer import with an empty DesFolder leaves folder empty and
            ' ends here.
            If folder = "" Then
                Exit Sub
            End If
            If OnlineExtensions = "" Then
                Exit Sub
            End If
            ' When the description has no "(" and the manufacturer is not blank, " (" and the
            ' manufacturer are appended. For example, "Firepower" with "Williams" becomes
            ' "Firepower (Williams".
            SelectedGameDescription = Trim(Ref.txtDesc.Text)
            If InStr(SelectedGameDescription, "(") <= 0 And Replace(Replace(Ref.txtManu.Text, " ", ""), vbTab, "") <> "" And SelectedGameDescription <> "" Then
                SelectedGameDescription = SelectedGameDescription & " (" & Ref.txtManu.Text
            End If
            SelectedGameName = Ref.txtGame.Text
            LastOnlineFolder = folder
            ' A False result from loadform abandons the import. In auto mode no dialog is shown,
            ' and SelecteFile is used as loadform left it.
            If Form2.loadform(False, False, False, False, False, True, auto) = False Then Exit Sub
            If auto = False Then
                Form2.ShowDialog()
            End If
            If SelecteFile = "" Then Exit Sub
            DesFolder = ReplaceAllCase(DesFolder, " lite", "") 'Removes a stray " lite" suffix from the media folder name.
            DesFolder = Application.StartupPath & "\Media\" & LastSysSection & "\" & DesFolder
            If DoInstructions = True Then DesFolder = Application.StartupPath & "\MEDIA\INSTRUCTION CARDS"
            If DoFlyer = True Then DesFolder = Application.StartupPath & "\MEDIA\FLYER IMAGES\FRONT"

            ' The remote file's extension decides whether both the local folder and the remote
            ' folder switch from images to videos.
            Dim newext As String = LCase(Replace(Path.GetExtension(SelecteFile), ".", ""))
            If newext = "m4v" Or newext = "mp4" Or newext = "f4v" Or newext = "avi" Then
                DesFolder = ReplaceAllCase(DesFolder, "images", "Videos")
                LastOnlineFolder = ReplaceAllCase(LastOnlineFolder, "images", "Videos")
            End If
            Dim DesFile As String = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & Path.GetExtension(SelecteFile)
            ' In auto (batch) mode the overwrite question is asked once for the whole batch. Yes
            ' overwrites this and later existing files, No skips them, and Cancel sets
            ' CancelOverWriteFiles so ImportFile_ stops the batch. Interactive imports ask for
            ' each file.
            If File.Exists(DesFile) Then
                If auto = True Then
                    If SetOverWriteFiles = False Then
                        SetOverWriteFiles = True
                        Dim yn As MsgBoxResult = MsgBox("One or more files already exists." & vbNewLine & vbNewLine & "Do you wish to overwrite existing files?" & vbNewLine & vbNewLine & "Selecting yes will overwrite existing files, no will skip existing files, cancel will abort. ", MsgBoxStyle.YesNoCancel, "Confirm Overwrite")
                        If yn = MsgBoxResult.Cancel Then CancelOverWriteFiles = True : Exit Sub
                        If yn = MsgBoxResult.Yes Then
                            OverWriteFiles = True
                        Else
                            OverWriteFiles = False
                            Exit Sub
                        End If
                    Else
                        If OverWriteFiles = False Then Exit Sub
                    End If
                Else
                    If MsgBox(AssetType & " already exists." & vbNewLine & vbNewLine & "Do you wish to overwrite?", MsgBoxStyle.OkCancel, "Confirm Overwrite") = MsgBoxResult.Cancel Then Exit Sub
                End If
            End If

            ' The download runs on its own thread while this thread polls every 15 ms. Once 1500
            ' ms have passed, PanelDownloading is shown over the whole area below PanelTop and
            ' PanelTop is disabled. DoEvents runs only while that panel is visible, so a short
            ' download never repaints the UI.
            Dim ts As Integer = Environment.TickCount
            Dim DownloadThread As New Thread(Sub() Thread_DownloadMedia(DoInstructions, DoFlyer, DesFile, DesFolder, AssetType, Ref))
            DownloadThread.Start()
            Thread.Sleep(20)
            While DownloadThread.IsAlive = True
                If Environment.TickCount - ts > 1500 Then
                    If Form1Ref.PanelDownloading.Visible = False Then
                        Form1Ref.PanelDownloading.Visible = True
                        Form1Ref.PanelDownloading.Left = 0
                        Form1Ref.PanelDownloading.Top = Form1Ref.PanelTop.Height
                        Form1Ref.PanelDownloading.Width = Form1Ref.Width
                        Form1Ref.PanelDownloading.Height = Form1Ref.Height - Form1Ref.PanelTop.Height
                        Form1Ref.PanelDownloading.BringToFront()
                        Form1Ref.PanelTop.Enabled = False
                    End If
                End If
                If Form1Ref.PanelDownloading.Visible = True Then
                    Application.DoEvents()
                End If
                Thread.Sleep(15)
            End While
            ' In auto mode the panels stay as they are. ImportFile_ restores them after the whole
            ' batch.
            If auto = False Then
                Form1Ref.PanelDownloading.Visible = False
                Form1Ref.PanelList.Visible = True
                Form1Ref.PanelTop.Enabled = True
                Form1Ref.PanelList.Enabled = True
            End If
            ' Cleared so the ValidateGame run that follows sees the downloaded file.
            ArrFileMatchFiles.Clear()
            ArrFileMatchFilesForSearching.Clear()
            ArrFileMatchNames.Clear()
            ArrFileMatchNamesStr = {}
            ArrFileMatchNamesStrIndex = {}
            ArrFileMatchNamesIndex = {}
        End If


    End Sub
    Public Function GetValidateGameListItem(gl As _GameList) As String
    End Function
    ''' <summary>
    ''' Worker-thread download. It reads the stored user name and password, builds a URL-encoded
    ''' query string and calls WC.DownloadFile into DesFile. Flyers also fetch INSIDE1–6 and BACK
    ''' pages, and instructions fetch numbered pages 1–8. A wheel is then shown as a thumbnail. Any
    ''' exception ends the method quietly, which in turn ends the polling loop in ImportFile.
    ''' </summary>
    Private Sub Thread_DownloadMedia(Doinstructions As Boolean, DoFlyer As Boolean, DesFile As String, DesFolder As String, AssetType As String, ByRef Ref As UserControl1)
        If Directory.Exists(DesFolder) = False Then
            Try
                Directory.CreateDirectory(DesFolder)
            Catch
            End Try
        End If
        ' User name read from the "U" value under the application's key in HKEY_CURRENT_USER, with
        ' an empty default.
        Dim U As String = Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "U", "").ToString

        Dim Crypt As New SYC
        Crypt.SymmProv(SYC.SymmProvEnum.DES)
        Dim P As String = ""
        Try
            ' The stored password value is cut at the first "|||EE", and only the part before it
            ' is DES-decrypted. If reading or decrypting throws, the thread returns before any
            ' request is made.
            P = Crypt.DESDecrypt(Split(Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "pass", "").ToString, "|||EE")(0), "YOUR_ENCRYPTION_KEY")
        Catch
            Exit Sub
        End Try

        ' Every request uses the same five parameters: user, password, folder, file and
        ' download=1. Only folder and file change between the requests below.
        Dim params As String = "user=" & HttpUtility.UrlEncode(U)
        params &= "&password=" & HttpUtility.UrlEncode(P)
        params &= "&folder=" & HttpUtility.UrlEncode(LastOnlineFolder)
        params &= "&file=" & HttpUtility.UrlEncode(SelecteFile)
        params &= "&download=1"

        Dim WC As New WebClient
        Try
            If Doinstructions = False Then
                ' Instructions skip this single download because their branch below fetches the
                ' base file and its numbered pages itself.
                WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
            End If
            If DoFlyer = True Then
                Try
                    ' Fetches INSIDE1 to INSIDE6 with the same remote file name. The first page
                    ' that fails leaves the loop through the surrounding Try, so later inside
                    ' pages are skipped, but BACK is still attempted. LastOnlineFolder ends as
                    ' "FLYER IMAGES\BACK".
                    For i = 1 To 6
                        DesFolder = Application.StartupPath & "\MEDIA\FLYER IMAGES\INSIDE" & i.ToString
                        If Directory.Exists(DesFolder) = False Then
                            Try
                                Directory.CreateDirectory(DesFolder)
                            Catch
                            End Try
                        End If
                        DesFile = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & Path.GetExtension(SelecteFile)
                        LastOnlineFolder = "FLYER IMAGES\INSIDE" & i.ToString
                        params = "user=" & HttpUtility.UrlEncode(U)
                        params &= "&password=" & HttpUtility.UrlEncode(P)
                        params &= "&folder=" & HttpUtility.UrlEncode(LastOnlineFolder)
                        params &= "&file=" & HttpUtility.UrlEncode(SelecteFile)
                        params &= "&download=1"
                        WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
                    Next
                Catch
                End Try
                Try
                    DesFolder = Application.StartupPath & "\MEDIA\FLYER IMAGES\BACK"
                    If Directory.Exists(DesFolder) = False Then
                        Try
                            Directory.CreateDirectory(DesFolder)
                        Catch
                        End Try
                    End If
                    DesFile = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & Path.GetExtension(SelecteFile)
                    LastOnlineFolder = "FLYER IMAGES\BACK"
                    params = "user=" & HttpUtility.UrlEncode(U)
                    params &= "&password=" & HttpUtility.UrlEncode(P)
                    params &= "&folder=" & HttpUtility.UrlEncode(LastOnlineFolder)
                    params &= "&file=" & HttpUtility.UrlEncode(SelecteFile)
                    params &= "&download=1"
                    WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
                Catch ex As Exception
                End Try
            End If
            If Doinstructions = True Then
                ' Names of more than two characters ending in " 1" to " 8" are reduced to their
                ' base. For example, "Firepower 3.png" becomes "Firepower.png", while ChosenFile
                ' keeps the original for a retry.
                If Len(Path.GetFileNameWithoutExtension(SelecteFile)) > 2 Then
                    Dim ChosenFile As String = SelecteFile
                    Dim Suffix As String = Right(Path.GetFileNameWithoutExtension(SelecteFile), 2)
                    Select Case Suffix
                        Case " 1", " 2", " 3", " 4", " 5", " 6", " 7", " 8"
                            SelecteFile = Mid(Path.GetFileNameWithoutExtension(SelecteFile), 1, Len(Path.GetFileNameWithoutExtension(SelecteFile)) - 2) & Path.GetExtension(SelecteFile)
                        Case Else
                    End Select
                    If Directory.Exists(DesFolder) = False Then
                        Try
                            Directory.CreateDirectory(DesFolder)
                        Catch
                        End Try
                    End If
                    ' Pages "<base> 1" to "<base> 8" are saved as "<description> i<ext>". The
                    ' first page that fails ends the loop, so a three-page card stops after page
                    ' 3.
                    Try
                        For i = 1 To 8
                            ' Mid from 1 over the full length returns the whole base name, so
                            ' NumberedFile is "<base> <i><ext>".
                            Dim NumberedFile As String = Mid(Path.GetFileNameWithoutExtension(SelecteFile), 1, Len(Path.GetFileNameWithoutExtension(SelecteFile))) & " " & i.ToString & Path.GetExtension(SelecteFile)
                            DesFile = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & " " & i.ToString & Path.GetExtension(SelecteFile)
                            params = "user=" & HttpUtility.UrlEncode(U)
                            params &= "&password=" & HttpUtility.UrlEncode(P)
                            params &= "&folder=" & HttpUtility.UrlEncode(LastOnlineFolder)
                            params &= "&file=" & HttpUtility.UrlEncode(NumberedFile)
                            params &= "&download=1"
                            WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
                        Next
                    Catch
                    End Try
                    params = "user=" & HttpUtility.UrlEncode(U)
                    params &= "&password=" & HttpUtility.UrlEncode(P)
                    params &= "&folder=" & HttpUtility.UrlEncode(LastOnlineFolder)
                    params &= "&file=" & HttpUtility.UrlEncode(SelecteFile)
                    params &= "&download=1"
                    If Directory.Exists(DesFolder) = False Then
                        Try
                            Directory.CreateDirectory(DesFolder)
                        Catch
                        End Try
                    End If
                    DesFile = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & Path.GetExtension(SelecteFile)
                    ' The base card is downloaded last. If it fails and the name was shortened
                    ' above, the originally chosen file is tried once more under the description's
                    ' name.
                    Try
                        WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
                    Catch
                        If SelecteFile <> ChosenFile Then
                            If Directory.Exists(DesFolder) = False Then
                                Try
                                    Directory.CreateDirectory(DesFolder)
                                Catch
                                End Try
                            End If
                            SelecteFile = ChosenFile
                            params = "user=" & HttpUtility.UrlEncode(U)
                            params &= "&password=" & HttpUtility.UrlEncode(P)
                            params &= "&folder=" & HttpUtility.UrlEncode(LastOnlineFolder)
                            params &= "&file=" & HttpUtility.UrlEncode(SelecteFile)
                            params &= "&download=1"
                            DesFile = DesFolder & "\" & ReplaceInvalidFileChars(Ref.txtDesc.Text) & Path.GetExtension(SelecteFile)
                            Try
                                WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
                            Catch
                            End Try
                        End If
                    End Try
                Else
                    ' Names of two characters or fewer reuse the query built at the start, which
                    ' still carries the original folder and file.
                    WC.DownloadFile(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx?" & params, DesFile)
                End If
            End If
            ' Same thumbnail step as the local wheel import: the image is scaled by 1/4.2 and
            ' replaces the control's previous image, which is disposed.
            If LCase(AssetType) = LCase("Wheel") Then
                Try
                    Dim oImg As Bitmap = New Bitmap(New MemoryStream(File.ReadAllBytes(DesFile)))
                    Dim newImg As New Bitmap(CInt(oImg.Width / 4.2), CInt(oImg.Height / 4.2))
                    Dim g As System.Drawing.Graphics = Graphics.FromImage(newImg)
                    g.DrawImage(oImg, New Rectangle(0, 0, newImg.Width, newImg.Height))
                    If Ref.PictureBox1.Image IsNot Nothing Then
                        Ref.PictureBox1.Image.Dispose()
                        Ref.PictureBox1.Image = Nothing
                    End If
                    Ref.PictureBox1.Image = newImg
                    g.Dispose()
                    oImg.Dispose()
                    oImg = Nothing
                Catch
                End Try
            End If
        Catch
        End Try
        WC.Dispose()
    End Sub
    ''' <summary>
    ''' Answers whether an exact file exists, using the per-folder cache. A known folder is found by
    ''' binary search on "dir|", mapped to its slot, and its sorted lowercase names are
    ''' binary-searched for the sanitized, lowercased file name. An unknown folder is listed once,
    ''' cached and then searched the same way, so the comparison is case-insensitive on the file
    ''' part.
    ''' </summary>
    Public Function FindFileExists(ByVal FileNamePath As String) As Boolean
        Static files() As String
        Dim DirPath As String = Path.GetDirectoryName(FileNamePath)
        ' The file part is sanitized the same way imported files are named, so a description
        ' containing ":" still matches the file written for it.
        FileNamePath = ReplaceInvalidFileChars(Path.GetFileName(FileNamePath))
        Dim MatchIndex As Integer = Array.BinarySearch(ArrFileMatchNamesStr, DirPath & "|")
        If MatchIndex > -1 Then
            MatchIndex = ArrFileMatchNamesIndex(MatchIndex)
            files = ArrFileMatchFiles.Item(MatchIndex)
            Dim index As Integer = Array.BinarySearch(files, LCase(FileNamePath))
            If index >= 0 Then
                Return True
            Else
                Return False
            End If
        Else
            'Create list of files for directory
            If SafeDirectoryExists(DirPath) Then
                files = Directory.GetFiles(DirPath)
                For n As Integer = 0 To UBound(files)
                    files(n) = Path.GetFileName(files(n).ToLower)
                Next
                ' Sorting is needed only when there is more than one name, because binary search
                ' requires ascending order.
                If UBound(files) > 0 Then
                    Array.Sort(files)
                End If
            Else
                files = {}
            End If
            ' When more than 185 folders are cached, the oldest one (slot 0, since folders are
            ' appended in scan order) is dropped from the three parallel lists before the new one
            ' is added.
            If ArrFileMatchNames.Count > 185 Then
                ArrFileMatchFiles.RemoveAt(0)
                ArrFileMatchFilesForSearching.RemoveAt(0)
                ArrFileMatchNames.RemoveAt(0)
            End If
            ArrFileMatchFiles.Add(files)
            'Create searchable list
            Dim filesforsearching(UBound(files)) As String
            For n As Integer = 0 To UBound(files)
                ' Fuzzy key: "ext|" plus the alphanumeric lowercase name with every "the" removed,
                ' then a null character and the real name. For example, "the addams family.png"
                ' gives "png|addamsfamily" & vbNullChar & "the addams family.png".
                filesforsearching(n) = Replace(Path.GetExtension(files(n)), ".", "") _
                         & "|" & Replace(ToAlphaNumeric(Path.GetFileNameWithoutExtension(files(n))), "the", "") _
                         & vbNullChar & files(n)
            Next
            Array.Sort(filesforsearching)
            ArrFileMatchFilesForSearching.Add(filesforsearching)
            ArrFileMatchNames.Add(DirPath & "|")
            'Sort list of paths
            ArrFileMatchNamesStr = ArrFileMatchNames.ToArray(GetType(String))
            'Create searchable names list
            ReDim ArrFileMatchNamesStrIndex(UBound(ArrFileMatchNamesStr))
            For n As Integer = 0 To UBound(ArrFileMatchNamesStr)
                ArrFileMatchNamesStrIndex(n) = ArrFileMatchNamesStr(n) & vbNullChar & n.ToString
            Next
            Array.Sort(ArrFileMatchNamesStr)
            Array.Sort(ArrFileMatchNamesStrIndex)
            ReDim ArrFileMatchNamesIndex(UBound(ArrFileMatchNamesStr))
            For n As Integer = 0 To UBound(ArrFileMatchNamesStr)
                ArrFileMatchNamesIndex(n) = Split(ArrFileMatchNamesStrIndex(n), vbNullChar)(1)
            Next

            Dim index As Integer = Array.BinarySearch(files, LCase(FileNamePath))
            If index >= 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Fuzzy lookup of a file in Dir. The query key is built the same way as the cached fuzzy keys
    ''' and binary-searched. An exact hit or the first key at the insertion point that starts with
    ''' the query wins, and the real file name after the null character is joined to Dir. Unknown
    ''' folders are scanned and cached first, as in FindFileExists.
    ''' </summary>
    Public Function FindFileMatch(ByVal Dir As String, ByVal fileWoExt As String, ByVal Ext As String, ByRef Result As String) As Boolean
        ' Appending a dummy file name and taking its directory yields the folder in the form
        ' Path.GetDirectoryName produces, as FindFileExists derives it, so both functions look up
        ' the same "dir|" keys.
        Dir = Path.GetDirectoryName(Dir & "\test.test")
        Dim MatchIndex As Integer = Array.BinarySearch(ArrFileMatchNamesStr, Dir & "|")
        Ext = Replace(LCase(Ext), ".", "")
        ' For example, Ext ".PNG" and "The Addams Family" give "png|addamsfamily". This is a
        ' prefix of the cached key "png|addamsfamilybally1992", so that file is found by the
        ' StartsWith test below.
        fileWoExt = Ext & "|" & Replace(ToAlphaNumeric(fileWoExt), "the", "")
        Static files() As String
        If MatchIndex > -1 Then
            MatchIndex = ArrFileMatchNamesIndex(MatchIndex)
            files = ArrFileMatchFilesForSearching.Item(MatchIndex)
            If UBound(files) < 0 Then Return False
            Dim index As Integer = Array.BinarySearch(files, fileWoExt)
            If index >= 0 Then
                Result = Dir & "\" & Split(files(index), vbNullChar)(1)
                Return True
            Else
                ' Not turns BinarySearch's negative result into the insertion point. Only that one
                ' neighbouring entry is tested as a prefix match.
                index = Not index
                If index <= UBound(files) AndAlso files(index).StartsWith(fileWoExt) Then
                    Result = Dir & "\" & Split(files(index), vbNullChar)(1)
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            'Create list of files for directory
            If SafeDirectoryExists(Dir) Then
                files = Directory.GetFiles(Dir)
                For n As Integer = 0 To UBound(files)
                    files(n) = Path.GetFileName(files(n).ToLower)
                Next
                If UBound(files) > 0 Then
                    Array.Sort(files)
                End If
            Else
                files = {}
            End If
            ' Same folder scan and index rebuild as in FindFileExists, but without removing the
            ' oldest entry.
            ArrFileMatchFiles.Add(files)
            'Create searchable list
            Dim filesforsearching(UBound(files)) As String
            For n As Integer = 0 To UBound(files)
                filesforsearching(n) = Replace(Path.GetExtension(files(n)), ".", "") _
                         & "|" & Replace(ToAlphaNumeric(Path.GetFileNameWithoutExtension(files(n))), "the", "") _
                         & vbNullChar & files(n)
            Next
            Array.Sort(filesforsearching)
            ArrFileMatchFilesForSearching.Add(filesforsearching)
            ArrFileMatchNames.Add(Dir & "|")
            'Sort list of paths
            ArrFileMatchNamesStr = ArrFileMatchNames.ToArray(GetType(String))
            'Create searchable names list
            ReDim ArrFileMatchNamesStrIndex(UBound(ArrFileMatchNamesStr))
            For n As Integer = 0 To UBound(ArrFileMatchNamesStr)
                ArrFileMatchNamesStrIndex(n) = ArrFileMatchNamesStr(n) & vbNullChar & n.ToString
            Next
            Array.Sort(ArrFileMatchNamesStr)
            Array.Sort(ArrFileMatchNamesStrIndex)
            ReDim ArrFileMatchNamesIndex(UBound(ArrFileMatchNamesStr))
            For n As Integer = 0 To UBound(ArrFileMatchNamesStr)
                ArrFileMatchNamesIndex(n) = Split(ArrFileMatchNamesStrIndex(n), vbNullChar)(1)
            Next

            If UBound(filesforsearching) < 0 Then Return False
            Dim index As Integer = Array.BinarySearch(filesforsearching, fileWoExt)
            If index >= 0 Then
                Result = Dir & "\" & Split(filesforsearching(index), vbNullChar)(1)
                Return True
            Else
                index = Not index
                If index <= UBound(filesforsearching) AndAlso filesforsearching(index).StartsWith(fileWoExt) Then
                    Result = Dir & "\" & Split(filesforsearching(index), vbNullChar)(1)
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Lowercases the text and keeps only a–z and 0–9, so accented letters, spaces and punctuation
    ''' are dropped. For example, "Pin-Bot!" becomes "pinbot". If nothing survives, the lowercased
    ''' input is returned unchanged, so "***" stays "***".
    ''' </summary>
    Private Function ToAlphaNumeric(S As String) As String
        Dim Lchar As Integer = Asc("a") - 1
        Dim Rchar As Integer = Asc("z") + 1
        Dim LNum As Integer = Asc("0") - 1
        Dim RNum As Integer = Asc("9") + 1
        Dim temp As String = ""
        S = LCase(S)
        Dim tempasc As Integer = 0
        For i As Integer = 1 To Len(S)
            tempasc = Asc(S.Substring(i - 1, 1))
            If (tempasc > Lchar AndAlso tempasc < Rchar) OrElse (tempasc > LNum AndAlso tempasc < RNum) Then
                temp &= Chr(tempasc)
            End If
        Next
        If temp = "" Then
            Return S
        Else
            Return temp
        End If
    End Function
    ''' <summary>
    ''' Tries four stages in order and returns the first full path found, or "". The stages are:
    ''' exact S for each extension; fuzzy S (only when EnableFileMatching); exact S_Stripped; and
    ''' fuzzy trimmed S_Stripped. Within a stage, the order of the extensions is the priority.
    ''' </summary>
    Public Function FindFile(Dir As String, S As String, S_Stripped As String, Extension As String) As String
        Dim Match As String = ""
        Dim Folder As String = Dir
        If Right(Folder, 1) <> "\" Then
            Folder &= "\"
        End If
        Dim i As Integer
        ' Extensions are lowercased and given a leading dot. For example, "png;.JPG" becomes
        ' ".png" and ".jpg".
        Dim Extensions() As String = Split(LCase(Extension), ";")
        For i = 0 To UBound(Extensions)
            If Left(Extensions(i), 1) <> "." Then
                Extensions(i) = "." & Extensions(i)
            End If
        Next
        For Each Extension In Extensions
            If FindFileExists(Folder & S & Extension) Then
                Return Folder & S & Extension
            End If
        Next
        If EnableFileMatching = False Then Return ""
        For Each Extension In Extensions
            If FindFileMatch(Folder, S, Extension, Match) Then
                Return Match
            End If
        Next
        For Each Extension In Extensions
            If FindFileExists(Folder & S_Stripped & Extension) Then
                Return Folder & S_Stripped & Extension
            End If
        Next
        For Each Extension In Extensions
            If FindFileMatch(Folder, Trim(S_Stripped), Extension, Match) Then
                Return Match
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Any exception raised while checking is reported as False.
    ''' </summary>
    Public Function SafeDirectoryExists(Dir As String) As Boolean
        Try
            If Directory.Exists(Dir) = True Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Recursively lists files matching any of the ";"-separated file patterns. A null file pattern
    ''' lists no files, and an empty one means "*.*". A dirPattern containing "ystem volume" returns
    ''' Nothing, and such a dirPath is listed without recursion. doesleep pauses 10 ms per pattern
    ''' and per top-level sub-folder. Recursive calls always pass False for it.
    ''' </summary>
    Public Function GetAllFiles(ByVal dirPath As String, ByVal dirPattern As String, ByVal filePattern As String, Optional ByVal incdirs As Boolean = True, Optional doesleep As Boolean = False) As String()
        Dim Lst As New ArrayList
        If LCase(dirPattern) Like "*ystem volume*" Then
            Return Nothing
        End If
        If LCase(dirPath) Like "*ystem volume*" Then
            incdirs = False
        End If

        Dim HasDirPattern As Boolean = (dirPattern IsNot Nothing)
        Dim HasFilePattern As Boolean = (filePattern IsNot Nothing)

        If HasDirPattern AndAlso dirPattern.Length = 0 Then dirPattern = "*.*"
        If HasFilePattern AndAlso filePattern.Length = 0 Then filePattern = "*.*"
        ' Pick out the files.
        If HasFilePattern Then
            For Each p As String In filePattern.Split(";"c)
                If doesleep Then Thread.Sleep(10)
                ' The OS search gets "?" in place of "[" to collect candidates. The results are
                ' then filtered with Like after "[" is escaped as "[[]" so it matches literally.
                ' For example, "Game [v1].vpx" is found and kept.
                If InStr(p, "[") > 0 Then
                    Dim fls() As String = Directory.GetFiles(dirPath, Replace(p, "[", "?"))
                    p = Replace(p, "[", "[[]")
                    For Each fl As String In fls
                        If LCase(Mid(fl, InStrRev(fl, "\") + 1)) Like LCase(p) Then
                            Lst.Add(fl)
                        End If
                    Next
                Else
                    Lst.AddRange(Directory.GetFiles(dirPath, p))
                End If
            Next
        End If
        ' Collect subdirectories if needed
        If incdirs Then
            For Each d As String In Directory.GetDirectories(dirPath, dirPattern)
                If doesleep Then Thread.Sleep(10)
                Lst.AddRange(GetAllFiles(d, dirPattern, filePattern, True, False))
            Next
        End If
        Return Lst.ToArray(GetType(String))
    End Function
    ''' <summary>
    ''' Lists which media kinds are missing for one game and shows them in lblMissing. Each kind is
    ''' looked up through FindFile by ROM name, then by game name, with videos tried before images.
    ''' The wheel counts as present only when the control already shows an image. Because FindFile
    ''' answers from the file-match cache, callers clear that cache after writing files.
    ''' </summary>
    Public Sub ValidateGame(ByVal rom As String, ByVal game As String, ref As UserControl1)
        Dim StrippedRom As String = rom
        Dim StrippedGame As String = game
        ' Text from the first "(" or "[" onward is cut off only when that bracket is not the first
        ' character. For example, "Medieval Madness (Williams 1997)" becomes "Medieval Madness".
        If InStr(StrippedRom, "(") > 1 Then
            StrippedRom = Trim(Mid(StrippedRom, 1, InStr(StrippedRom, "(") - 1))
        End If
        If InStr(StrippedRom, "[") > 1 Then
            StrippedRom = Trim(Mid(StrippedRom, 1, InStr(StrippedRom, "[") - 1))
        End If
        If InStr(StrippedGame, "(") > 1 Then
            StrippedGame = Trim(Mid(StrippedGame, 1, InStr(StrippedGame, "(") - 1))
        End If
        If InStr(StrippedGame, "[") > 1 Then
            StrippedGame = Trim(Mid(StrippedGame, 1, InStr(StrippedGame, "[") - 1))
        End If

        Dim missingstr As String = ""
        Dim MediaTypeFolder As String
        Dim tmpMatchFullPath As String = ""
        If ref.PictureBox1.Image Is Nothing Then
            missingstr &= "Wheel, "
        End If

        If DesktopMode = True Then
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Table Videos Desktop\"
            tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp4;.f4v")
            If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp4;.f4v")
            If tmpMatchFullPath = "" Then
                MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Table Images Desktop\"
                tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
                If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
                If tmpMatchFullPath = "" Then
                    missingstr &= "Playfield, "
                End If
            End If
        Else
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Table Videos\"
            tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp4;.f4v")
            If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp4;.f4v")
            If tmpMatchFullPath = "" Then
                MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Table Images\"
                tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
                If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
                If tmpMatchFullPath = "" Then
                    missingstr &= "Playfield, "
                End If
            End If
        End If

        MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Backglass Videos\"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp4;.f4v")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp4;.f4v")
        If tmpMatchFullPath = "" Then
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Backglass Images\"
            tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
            If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
            If tmpMatchFullPath = "" Then
                missingstr &= "Backglass, "
            End If
        End If

        MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Table Audio\"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp3;.ogg;.wav")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp3;.ogg;.wav")
        If tmpMatchFullPath = "" Then
            missingstr &= "Audio, "
        End If


        MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Launch Audio\"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp3;.ogg;.wav")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp3;.ogg;.wav")
        If tmpMatchFullPath = "" Then
            missingstr &= "Launch Audio, "
        End If

        ' Flyers and instruction cards live in folders shared by all systems, not under the
        ' current system's media folder.
        MediaTypeFolder = Application.StartupPath & "\MEDIA\Flyer Images\Front"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
        If tmpMatchFullPath = "" Then
            missingstr &= "Flyer, "
        End If

        MediaTypeFolder = Application.StartupPath & "\MEDIA\Instruction Cards"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.swf")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.swf")
        If tmpMatchFullPath = "" Then
            missingstr &= "Instructions, "
        End If

        MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\DMD Videos\"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp4;.f4v")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp4;.f4v")
        If tmpMatchFullPath = "" Then
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\DMD Images\"
            tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
            If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
            If tmpMatchFullPath = "" Then
                missingstr &= "DMD, "
            End If
        End If

        MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Topper Videos\"
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp4;.f4v")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp4;.f4v")
        If tmpMatchFullPath = "" Then
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Topper Images\"
            tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
            If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
            If tmpMatchFullPath = "" Then
                missingstr &= "Topper, "
            End If
        End If

        ' The colour setting selects which pair of Real DMD folders is searched, both for videos
        ' and for the image fallback.
        If XDMD_EnableColor = True Then
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Real DMD Color Videos\"
        Else
            MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Real DMD Videos\"
        End If
        tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".mp4;.f4v;.avi")
        If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".mp4;.f4v;.avi")
        If tmpMatchFullPath = "" Then
            If XDMD_EnableColor = True Then
                MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Real DMD Color Images\"
            Else
                MediaTypeFolder = Application.StartupPath & "\MEDIA\" & LastSysSection & "\Real DMD Images\"
            End If
            tmpMatchFullPath = FindFile(MediaTypeFolder, rom, StrippedRom, ".png;.jpg")
            If tmpMatchFullPath = "" Then tmpMatchFullPath = FindFile(MediaTypeFolder, game, StrippedGame, ".png;.jpg")
            If tmpMatchFullPath = "" Then
                missingstr &= "Real DMD, "
            End If
        End If

        ' Each missing entry ends with ", ", so the last two characters are trimmed. For example,
        ' "Wheel, DMD, " becomes "Missing: Wheel, DMD".
        If Len(missingstr) > 2 Then
            ref.lblMissing.Text = "Missing: " & Mid(missingstr, 1, Len(missingstr) - 2)
        Else
            ref.lblMissing.Text = "Missing: None"
        End If
    End Sub
    ''' <summary>
    ''' Clears attributes on each file so read-only files can be deleted, deletes the files, and
    ''' recurses into sub-folders. The folder itself is removed only when no sub-folders remain. Any
    ''' failure is ignored, so locked files simply stay.
    ''' </summary>
    Private Sub DeleteDirectory(ByVal Dir As String)
        If SafeDirectoryExists(Dir) = True Then
            Dim f As String
            For Each f In Directory.GetFiles(Dir)
                Try
                    File.SetAttributes(f, IO.FileAttributes.Normal)
                Catch
                End Try
                Try
                    File.Delete(f)
                Catch
                End Try
            Next
            Try
                For Each f In Directory.GetDirectories(Dir)
                    DeleteDirectory(f)
                    Try
                        For Each r In Directory.GetDirectories(Dir)
                            DeleteDirectory(r)
                        Next
                    Catch
                    End Try
                Next
            Catch
            End Try
            Try
                If UBound(Directory.GetDirectories(Dir)) < 0 Then
                    Try
                        Directory.Delete(Dir)
                    Catch
                    End Try
                End If
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs 7za.exe from the application folder, with the target folder as working directory. "e"
    ''' extracts all files flat and "x" keeps their paths, while -y answers prompts with yes and -bd
    ''' turns off the progress indicator. Returns True once the process has exited, whatever its
    ''' exit code, and False only when starting it throws.
    ''' </summary>
    Private Function Extract7ZIP(ByVal SrcFile As String, ByVal ExtractFolder As String, ByVal DontExtractPaths As Boolean) As Boolean
        Dim p As New Process
        Try
            p.StartInfo.WorkingDirectory = ExtractFolder

            If DontExtractPaths = True Then
                p.StartInfo.Arguments = "e -bd -y " & Chr(34) & SrcFile & Chr(34)
            Else
                p.StartInfo.Arguments = "x -bd -y " & Chr(34) & SrcFile & Chr(34)
            End If
            p.StartInfo.FileName = Application.StartupPath & "\7za.exe"
            p.StartInfo.CreateNoWindow = True
            p.StartInfo.UseShellExecute = True
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p.Start()
            p.WaitForExit()
            Return True
        Catch
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Case-insensitive check for "true", "on", "yes" or "1". Anything else, including an empty
    ''' string, is False.
    ''' </summary>
    Private Function IsON(strng As String) As Boolean
        Select Case LCase(strng)
            Case "true", "on", "yes", "1"
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Starts Exe with the given working folder and arguments, optionally hidden, and waits for it
    ''' only when asked. The Process object is returned on every path, including when Start throws,
    ''' in which case it was never started.
    ''' </summary>
    Private Function LaunchProcess(ByVal WorkingPath As String, ByVal Exe As String, ByVal Hide As Boolean, ByVal Params As String, ByVal WaitForExit As Boolean) As Process
        Dim p As New Process
        p.StartInfo.WorkingDirectory = WorkingPath
        p.StartInfo.FileName = Exe
        p.StartInfo.Arguments = Params
        If Hide = True Then
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        End If
        Try
            p.Start()
            If WaitForExit = True Then
                p.WaitForExit()
            Else
                Return p
            End If
            Return p
        Catch ex As Exception
        End Try
        Return p
    End Function
    ''' <summary>
    ''' Repeatedly finds the first case-insensitive match, takes its exact casing, and replaces
    ''' every occurrence with that casing. For example, "IMAGES images" with "images"→"Videos" takes
    ''' two passes and becomes "Videos Videos". The counter caps the loop at 5001 passes, so a
    ''' replacement that still contains the search text cannot loop forever.
    ''' </summary>
    Private Function ReplaceAllCase(s As String, find As String, rep As String) As String
        Dim cnt As Integer = 0
        While InStr(LCase(s), LCase(find)) > 0
            cnt += 1
            Dim Pos As Integer = InStr(LCase(s), LCase(find))
            Dim Found As String = Mid(s, Pos, Len(find))
            s = Replace(s, Found, rep)
            If cnt > 5000 Then Exit While
        End While
        Return s
    End Function
    ''' <summary>
    ''' Removes double quotes and doubles "%" so the value survives as one quoted batch-file
    ''' argument without variable expansion. For example, "100% Fun" becomes "100%% Fun".
    ''' </summary>
    Private Function BatchArgument(ByVal Value As String) As String
        Return Replace(Replace(Value, Chr(34), ""), "%", "%%")
    End Function
    ''' <summary>
    ''' Generates videos for one game by running the front-end executable with -createvideos through
    ''' a temporary batch file. Pending edits are saved and the system reloaded first. The method
    ''' requires ffmpeg.exe beside the application. Afterwards the cache is cleared and the game
    ''' revalidated, so new videos show up.
    ''' </summary>
    Public Sub CreateVideos(Ref As UserControl1)
        Dim RomName As String = Ref.txtGame.Text
        Dim Desc As String = Ref.txtDesc.Text
        If ChangesMade = True OrElse ChangesMadeNotComplete = True Then
            If Form1.LoseChangeMade(False) = False Then Exit Sub
            If Form1.CheckAndSaveChanges(False) = False Then Exit Sub
            Form1.LoadSystem(Form1.ArrSystemNames(Form1.DropSystem.SelectedIndex).ToString, Form1.DropSystem.Items(Form1.DropSystem.SelectedIndex).ToString, Form1.ArrCustomSystemNames(Form1.DropSystem.SelectedIndex).ToString, False)
        End If
        If File.Exists(Application.StartupPath & "\ffmpeg.exe") = False Then
            MsgBox("ffmpeg.exe not found. To use this feature please place ffmpeg.exe in the application folder.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "ffmpeg.exe not found.")
            Exit Sub
        End If
        Dim System As String = Form1.ArrSystemNames(Form1.DropSystem.SelectedIndex).ToString
        ' OkCancel (1) Or YesNoCancel (3) is 3, so the box shows Yes/No/Cancel. Yes overwrites
        ' existing videos, No keeps them, and Cancel aborts.
        Dim yn As MsgBoxResult = MsgBox("Do you wish to overwrite existing videos if they exist?", MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "Create Video?")
        If yn = MsgBoxResult.Cancel Then Exit Sub
        Dim overwrite As Boolean = False
        If yn = MsgBoxResult.Yes Then overwrite = True
        Dim sw As StreamWriter = File.CreateText(Application.StartupPath & "\tmplaunch.bat")
        ' The first two characters of the startup path (for example "C:") switch the batch file's
        ' drive before the cd, because cd alone does not change drive.
        sw.WriteLine(Mid(Application.StartupPath, 1, 2))
        sw.WriteLine("cd " & Chr(34) & Application.StartupPath & Chr(34))
        sw.WriteLine(Chr(34) & Application.StartupPath & "\pinballx.exe" & Chr(34) & " -createvideos " & Chr(34) & BatchArgument(RomName) & Chr(34) & " " & Chr(34) & BatchArgument(Desc) & Chr(34) & " " & Chr(34) & BatchArgument(System) & Chr(34) & " " & overwrite.ToString)
        sw.Flush()
        sw.Close()
        sw.Dispose()
        Try
            ' cmd runs the batch hidden, and Shell waits for it to finish, so the batch file can
            ' be deleted right after.
            Shell("cmd.exe /c " & Chr(34) & Application.StartupPath & "\tmplaunch.bat" & Chr(34), AppWinStyle.Hide, True)
        Catch
        End Try
        Try
            File.Delete(Application.StartupPath & "\tmplaunch.bat")
        Catch ex As Exception
        End Try
        ArrFileMatchFiles.Clear()
        ArrFileMatchFilesForSearching.Clear()
        ArrFileMatchNames.Clear()
        ArrFileMatchNamesStr = {}
        ArrFileMatchNamesStrIndex = {}
        ArrFileMatchNamesIndex = {}
        ValidateGame(Ref.txtGame.Text, Ref.txtDesc.Text, Ref)
    End Sub
    ''' <summary>
    ''' Launches the selected game's table. The game is matched in GameList by ROM and description,
    ''' and the table file is resolved from the system's "tablepath". Archives are extracted to a
    ''' temporary folder. The optional before and after commands run around the emulator, and the
    ''' method blocks, while pumping UI messages, until the emulator exits.
    ''' </summary>
    Public Sub LaunchFile(Ref As UserControl1)
        Dim RomName As String = Ref.txtGame.Text
        Dim Desc As String = Ref.txtDesc.Text
        If ChangesMade = True OrElse ChangesMadeNotComplete = True Then
            If Form1.LoseChangeMade(False) = False Then Exit Sub
            If Form1.CheckAndSaveChanges(False) = False Then Exit Sub
            Form1.LoadSystem(Form1.ArrSystemNames(Form1.DropSystem.SelectedIndex).ToString, Form1.DropSystem.Items(Form1.DropSystem.SelectedIndex).ToString, Form1.ArrCustomSystemNames(Form1.DropSystem.SelectedIndex).ToString, False)
        End If

        Dim GameID As Integer = -1
        For i = 0 To UBound(GameList)
            If GameList(i).RomName <> "" Then
                If RomName = GameList(i).RomName Then
                    If Desc = GameList(i).GameName Then
                        GameID = i
                        Exit For
                    End If
                End If
            End If
        Next
        If GameID <> -1 Then
            Dim p As New Process
            Dim Parameter As String = INI.ReadString(GameList(GameID).System, "Parameters")
            Dim Table As String = Trim(GameList(GameID).RomName)
            Dim origtable As String = Table
            ' When the stored name is not a file, a known table or archive extension is stripped.
            ' For example, "Firepower.vpx" becomes "Firepower", and .vpt, .vpx, .fpt, .upt, .zip,
            ' .rar and .7z are then tried in that order.
            If File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table) = False Then
                If Len(Table) > 4 Then
                    If Right(LCase(Table), 4) = ".upt" Or Right(LCase(Table), 4) = ".fpt" Or Right(LCase(Table), 4) = ".rar" Or Right(LCase(Table), 4) = ".zip" Or Right(LCase(Table), 4) = ".vpt" Or Right(LCase(Table), 4) = ".vpx" Then
                        Table = Mid(Table, 1, Len(Table) - 4)
                    ElseIf Right(LCase(Table), 3) = ".7z" Then
                        Table = Mid(Table, 1, Len(Table) - 3)
                    End If
                ElseIf Len(Table) > 3 Then
                    If Right(LCase(Table), 3) = ".7z" Then
                        Table = Mid(Table, 1, Len(Table) - 3)
                    End If
                End If
                Dim found As Boolean = False
                Dim foundDir As Boolean = False
                Dim TableWithoutExt As String = Table
                If File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".vpt") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".vpt")
                ElseIf File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".vpx") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".vpx")
                ElseIf File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".fpt") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".fpt")
                ElseIf File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".upt") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".upt")
                ElseIf File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".zip") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".zip")
                ElseIf File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".rar") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".rar")
                ElseIf File.Exists(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".7z") Then
                    Table = Path.GetFileName(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table & ".7z")
                Else
                    Dim SrcPath As String = INI.ReadString(GameList(GameID).System, "tablepath")
                    ' FindFile tries the ROM names first, then the game names, and returns a full
                    ' path. The final step below reduces it to a bare file name.
                    Table = FindFile(SrcPath, GameList(GameID).RomName, GameList(GameID).StrippedRomName, ".vpt;.vpx;.fpt;.upt;.zip;.7z;.rar")
                    If Table = "" Then Table = FindFile(SrcPath, GameList(GameID).GameName, GameList(GameID).StrippedGameName, ".vpt;.vpx;.fpt;.upt;.zip;.7z;.rar")
                    Dim SubFolder As String = ""
                    If Table = "" Then
                        If foundDir = False Then
                            foundDir = True
                            ' Failing that, a sub-folder named after the table, or else after the
                            ' game, is searched. Playable table files are preferred over archives,
                            ' and Table becomes "Sub\file".
                            If SafeDirectoryExists(SrcPath & "\" & TableWithoutExt) Then
                                SrcPath = SrcPath & "\" & TableWithoutExt
                                SubFolder &= TableWithoutExt & "\"
                                found = True
                            Else
                                If SafeDirectoryExists(SrcPath & "\" & GameList(GameID).GameName) Then
                                    SrcPath = SrcPath & "\" & GameList(GameID).GameName
                                    SubFolder &= GameList(GameID).GameName & "\"
                                    found = True
                                End If
                            End If
                        End If
                        If found = True Then
                            Dim TableFiles() As String = Directory.GetFiles(SrcPath)
                            For Each f In TableFiles
                                Dim ext As String = LCase(Replace(Path.GetExtension(f), ".", ""))
                                Select Case ext
                                    Case "vpt", "vpx", "fpt", "upt"
                                        Table = SubFolder & Path.GetFileName(f)
                                        Exit For
                                End Select
                            Next
                            If Table = "" Then
                                For Each f In TableFiles
                                    Dim ext As String = LCase(Replace(Path.GetExtension(f), ".", ""))
                                    Select Case ext
                                        Case "7z", "rar", "zip"
                                            Table = SubFolder & Path.GetFileName(f)
                                            Exit For
                                    End Select
                                Next
                            End If
                        End If
                    End If
                    ' Custom games with no resolved file still launch with their original name.
                    ' Any other game stops with a message.
                    If Table = "" Then
                        If GameList(GameID).Custom = True Then
                            Table = origtable
                        Else
                            MsgBox("Game not found")
                            Exit Sub
                        End If
                    Else
                        ' For example, a table found in the "Firepower" sub-folder gives
                        ' "Firepower\Firepower.vpx", relative to tablepath.
                        Table = SubFolder & Path.GetFileName(Table)
                    End If
                End If
            End If
            Dim Executable As String = INI.ReadString(GameList(GameID).System, "Executable")
            ' ".exe" is appended when missing. For example, "VPinball" becomes "VPinball.exe".
            ' Names of four characters or fewer always receive it.
            If Len(Executable) > 4 Then
                If Right(LCase(Executable), 4) <> ".exe" Then Executable &= ".exe"
            Else
                Executable &= ".exe"
            End If
            ' AltDir and AltFile fill the [TABLEPATH] and [TABLEFILE] placeholders. They point at
            ' tablepath and the resolved table unless an archive is extracted below.
            Dim AltDir As String = INI.ReadString(GameList(GameID).System, "tablepath", "")
            Dim AltFile As String = Table
            Dim tmpExt = LCase(Replace(Path.GetExtension(Table), ".", ""))
            If tmpExt = "zip" Or tmpExt = "rar" Or tmpExt = "7z" Then
                ' The extraction folder is emptied first so only this archive's files are
                ' considered.
                DeleteDirectory(Path.GetTempPath & "Unzipped7-Zip")
                Try
                    Directory.CreateDirectory(Path.GetTempPath & "Unzipped7-Zip")
                Catch
                End Try
                Extract7ZIP(INI.ReadString(GameList(GameID).System, "tablepath") & "\" & Table, Path.GetTempPath & "Unzipped7-Zip", True)
                Dim ExtractedFile As String = ""
                Dim dirfiles() As String = Directory.GetFiles(Path.GetTempPath & "Unzipped7-Zip")
                ' The last table file in enumeration order wins.
                For Each ExtractedFile In dirfiles
                    Try
                        Select Case LCase(Replace(Path.GetExtension(ExtractedFile), ".", ""))
                            Case "vpt", "vpx", "fpt", "upt"
                                AltFile = Path.GetFileName(ExtractedFile)
                                AltDir = Path.GetTempPath & "Unzipped7-Zip"
                        End Select
                    Catch
                    End Try
                Next
                ' If the chosen file's name contains "beta", any table file without "beta"
                ' replaces it.
                If InStr(LCase(AltFile), "beta") > 0 Then
                    For Each ExtractedFile In dirfiles
                        Try
                            Select Case LCase(Replace(Path.GetExtension(ExtractedFile), ".", ""))
                                Case "vpt", "vpx", "fpt", "upt"
                                    If InStr(LCase(ExtractedFile), "beta") = 0 Then
                                        AltFile = Path.GetFileName(ExtractedFile)
                                        AltDir = Path.GetTempPath & "Unzipped7-Zip"
                                    End If
                            End Select
                        Catch
                        End Try
                    Next
                End If
            End If
            ' The before command is configured by the system's "LaunchBefore*" keys. It waits for
            ' exit unless "LaunchBeforeWaitForExit" says otherwise, because the default is "true".
            If IsON(INI.ReadString(GameList(GameID).System, "LaunchBeforeEnabled", "False")) = True Then
                LaunchProcess(INI.ReadString(GameList(GameID).System, "LaunchBeforeWorkingPath", ""), INI.ReadString(GameList(GameID).System, "LaunchBeforeExecutable", ""), IsON(INI.ReadString(GameList(GameID).System, "LaunchBeforeHideWindow", "False")), ReplaceAllCase(ReplaceAllCase(INI.ReadString(GameList(GameID).System, "LaunchBeforeParameters", ""), "[TABLEPATH]", AltDir), "[TABLEFILE]", AltFile), IsON(INI.ReadString(GameList(GameID).System, "LaunchBeforeWaitForExit", "true")))
            End If
            Parameter = ReplaceAllCase(Parameter, "[TABLEPATH]", AltDir)
            Parameter = ReplaceAllCase(Parameter, "[TABLEFILE]", AltFile)
            p.StartInfo.Arguments = Parameter
            p.StartInfo.FileName = Executable
            p.StartInfo.WorkingDirectory = INI.ReadString(GameList(GameID).System, "WorkingPath")
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p.StartInfo.UseShellExecute = True
            ' Only a system section named "visualpinball" (case-insensitively) also starts the
            ' helper executable from the application folder, and only when "Bypass" is on, which
            ' it is by default.
            Dim LaunchingVP As Boolean = (LCase(GameList(GameID).System) = LCase("visualpinball"))
            Try
                p.Start()

                If LaunchingVP = True Then
                    If IsON(INI.ReadString(GameList(GameID).System, "Bypass", "True")) = True Then
                        LaunchProcess(Application.StartupPath, "vpauto.exe", True, "", False)
                    End If
                End If

                ' Polling with DoEvents keeps the window responsive while this method waits for
                ' the table to close. The after command runs afterwards, even if starting failed.
                While p.HasExited = False
                    Thread.Sleep(50)
                    Application.DoEvents()
                End While
            Catch ex As Exception

                MsgBox("Error: " & vbNewLine & ex.Message)
            End Try

            If IsON(INI.ReadString(GameList(GameID).System, "LaunchAfterEnabled", "False")) = True Then
                LaunchProcess(INI.ReadString(GameList(GameID).System, "LaunchAfterWorkingPath", ""), INI.ReadString(GameList(GameID).System, "LaunchAfterExecutable", ""), IsON(INI.ReadString(GameList(GameID).System, "LaunchAfterHideWindow", "False")), ReplaceAllCase(ReplaceAllCase(INI.ReadString(GameList(GameID).System, "LaunchAfterParameters", ""), "[TABLEPATH]", AltDir), "[TABLEFILE]", AltFile), IsON(INI.ReadString(GameList(GameID).System, "LaunchAfterWaitForExit", "true")))
            End If

        End If

    End Sub
    ''' <summary>
    ''' Fills the description, manufacturer, type and year boxes from the database entry picked in
    ''' Form2. For example, the description becomes "Firepower (Williams 1980)".
    ''' </summary>
    Public Sub LoadDescriptions_(Ref As UserControl1)
        Form2.loadform(False, False, False, True, False)
        Form2.ShowDialog()
        If SelecteFile = "" Then Exit Sub
        With IPDBList(SelecteFile)
            Ref.txtDesc.Text = .Name & " (" & .Manufacturer & " " & .Year & ")"
            Ref.txtManu.Text = .Manufacturer
            Ref.txtType.Text = .GameType
            Ref.txtYear.Text = .Year
        End With
    End Sub
    ''' <summary>
    ''' Shows the ROM picker and, on a match, sets the ROM button to the text after "--||==" in the
    ''' parallel internal entry. ClearFile is honoured only when no match ended the method first.
    ''' </summary>
    Public Sub LoadRom(Ref As UserControl1)
        Form2.loadform(False, False, False, False, True)
        Form2.ShowDialog()
        If SelecteFile <> "" Then
            For i = 0 To UBound(VPinMAMEList)
                If SelecteFile = VPinMAMEList(i) Then
                    Ref.cmdROM.Text = Split(VPinMAMEListInternal(i), "--||==")(1)
                    Exit Sub
                End If
            Next
        End If
        If ClearFile = True Then
            Ref.cmdROM.Text = "ROM"
            ClearFile = False
        End If
    End Sub
    ''' <summary>
    ''' Imports a table, a backglass (B2S) or a ROM into the current system. A directly usable file
    ''' is copied as is. For tables and B2S, an archive is extracted flat into a temporary folder
    ''' and a suitable file taken from it. The copy goes to the system's TablePath, or to
    ''' VPinMAMERomPath2 for ROMs, and the game field is updated.
    ''' </summary>
    Public Sub ImportTableOrB2s(Ref As UserControl1, DoB2S As Boolean, DoROM As Boolean)
        If Form1Ref.LoseChangeMade(False) = False Then Exit Sub
        If ChangesMade = True Then
            Dim yn As MsgBoxResult = MsgBox("Your changes need to be saved before continuing." & vbNewLine & vbNewLine & "Do you wish to save changes?", MsgBoxStyle.YesNoCancel, "Confirm save changes")
            If yn = MsgBoxResult.Cancel Then Exit Sub
            If yn = MsgBoxResult.Yes Then
                Form1Ref.SaveSystem(LastSysSection, LastSys)
            End If
            ChangesMade = False
        End If
        Form1Ref.OpenFileDialog1.Title = "Import "
        Dim FileType As String = ""
        If DoB2S = True Then
            Form1Ref.OpenFileDialog1.Title &= "Direct B2S"
            FileType = "Direct B2S"
            Form1Ref.OpenFileDialog1.Filter = "Direct B2S Files (*.directb2s;*.exe;*.zip;*.rar;*.7z)|*.directb2s;*.exe;*.zip;*.rar;*.7z"
        ElseIf DoROM = True Then
            Form1Ref.OpenFileDialog1.Title &= "Visual PinMAME ROM"
            FileType = "Visual PinMAME ROM"
            Form1Ref.OpenFileDialog1.Filter = "Visual PinMAME ROM (*.zip)|*.zip"
        Else
            Form1Ref.OpenFileDialog1.Title &= "Visual Pinball Table"
            FileType = "Visual Pinball Table"
            Form1Ref.OpenFileDialog1.Filter = "Visual Pinball Tables (*.vpt;*.vpx;*.zip;*.rar;*.7z)|*.vpt;*.vpx;*.zip;*.rar;*.7z"
        End If
        Form1Ref.OpenFileDialog1.FileName = ""
        If Form1Ref.OpenFileDialog1.ShowDialog() <> DialogResult.Cancel Then
            Dim SrcFile As String = ""
            Try
                If File.Exists(Form1Ref.OpenFileDialog1.FileName) = True Then
                    Dim FileExt As String = LCase(Replace(Path.GetExtension(Form1Ref.OpenFileDialog1.FileName), ".", ""))
                    If DoB2S = True Then
                        Select Case FileExt
                            Case "directb2s", "exe"
                                SrcFile = Form1Ref.OpenFileDialog1.FileName
                            Case Else

                        End Select
                    ElseIf DoROM = True Then
                        Select Case FileExt
                            Case "zip"
                                SrcFile = Form1Ref.OpenFileDialog1.FileName
                            Case Else

                        End Select
                    Else
                        Select Case FileExt
                            Case "vpt", "vpx"
                                SrcFile = Form1Ref.OpenFileDialog1.FileName
                            Case Else

                        End Select
                    End If
                    ' ROM imports never extract, because the selected zip is itself the ROM.
                    If SrcFile = "" And DoROM = False Then
                        Select Case FileExt
                            Case "rar", "7z", "zip"
                                ' 7za extracts into the current directory here, so the current
                                ' directory is switched to the temporary folder for the call and
                                ' then back.
                                Directory.SetCurrentDirectory(Application.StartupPath)
                                DeleteDirectory(Path.GetTempPath & "Unzipped7-Zip")
                                Try
                                    Directory.CreateDirectory(Path.GetTempPath & "Unzipped7-Zip")
                                Catch
                                End Try
                                Directory.SetCurrentDirectory(Path.GetTempPath & "Unzipped7-Zip")
                                Shell(Chr(34) & Application.StartupPath & "\7za.exe" & Chr(34) & " e -bd -y  " & Chr(34) & Replace(Form1Ref.OpenFileDialog1.FileName, Chr(133), "?") & Chr(34), AppWinStyle.Hide, True)
                                Directory.SetCurrentDirectory(Application.StartupPath)

                                Dim DirFiles() As FileSystemInfo = GetAllFileSystemInfos(Path.GetTempPath & "Unzipped7-Zip", "*.*", "*.*")
                                ' For B2S, a .directb2s file is preferred over an .exe. For
                                ' tables, the first .vpt or .vpx file is used.
                                If DoB2S = True Then
                                    For Each d In DirFiles
                                        If TypeOf (d) Is DirectoryInfo Then Continue For
                                        Select Case LCase(Replace(Path.GetExtension(d.FullName), ".", ""))
                                            Case "directb2s"
                                                SrcFile = d.FullName
                                                Exit For
                                            Case Else
                                        End Select
                                    Next
                                    If SrcFile = "" Then
                                        For Each d In DirFiles
                                            If TypeOf (d) Is DirectoryInfo Then Continue For
                                            Select Case LCase(Replace(Path.GetExtension(d.FullName), ".", ""))
                                                Case "exe"
                                                    SrcFile = d.FullName
                                                    Exit For
                                                Case Else
                                            End Select
                                        Next
                                    End If
                                Else
                                    For Each d In DirFiles
                                        If TypeOf (d) Is DirectoryInfo Then Continue For
                                        Select Case LCase(Replace(Path.GetExtension(d.FullName), ".", ""))
                                            Case "vpt", "vpx"
                                                SrcFile = d.FullName
                                                Exit For
                                            Case Else
                                        End Select
                                    Next
                                End If
                            Case Else

                        End Select
                    End If
                    If SrcFile <> "" Then
                        Dim IniSection As String
                        Dim TableFolder As String
                        ' Visual Pinball and Future Pinball use their name without spaces as INI
                        ' section. Other systems are found by scanning "System_1" to "System_20"
                        ' for a matching Name.
                        If LCase(LastSysSection) = LCase("visual pinball") Or LCase(LastSysSection) = LCase("future pinball") Then
                            IniSection = Replace(LastSysSection, " ", "")
                        Else
                            For i = 1 To 20
                                If INI.ReadString("System_" & i.ToString, "Name", "") = LastSysSection Then
                                    IniSection = "System_" & i.ToString
                                    Exit For
                                End If
                            Next
                        End If
                        TableFolder = INI.ReadString(IniSection, "TablePath", "")
                        If DoROM = True Then
                            TableFolder = VPinMAMERomPath2
                        End If
                        If SafeDirectoryExists(TableFolder) = True Then
                            Dim DesFile As String = Path.GetFileName(SrcFile)
                            Dim DesFileWOExt As String = Path.GetFileNameWithoutExtension(SrcFile)
                            ' A B2S file is renamed after the game field when that field is
                            ' filled. For example, "Firepower" becomes "Firepower.directb2s".
                            If DoB2S = True Then
                                If Ref.txtGame.Text <> "" Then
                                    DesFile = ReplaceInvalidFileChars(Ref.txtGame.Text) & Path.GetExtension(SrcFile)
                                End If
                            End If
                            If File.Exists(TableFolder & "\" & DesFile) Then
                                If MsgBox("The " & FileType & " already exists." & vbNewLine & vbNewLine & "Do you wish to overwrite?", MsgBoxStyle.OkCancel, "Confirm Overwrite") = MsgBoxResult.Cancel Then Exit Sub
                            End If
                            File.Copy(SrcFile, TableFolder & "\" & DesFile, True)
                            ' A table import also copies a .directb2s and an .exe with the same
                            ' base name from the source folder, when they exist.
                            If DoB2S = False And DoROM = False Then
                                Dim tmpLeftDir As String = Path.GetDirectoryName(SrcFile)
                                If File.Exists(tmpLeftDir & "\" & DesFileWOExt & ".directb2s") Then File.Copy(tmpLeftDir & "\" & DesFileWOExt & ".directb2s", TableFolder & "\" & DesFileWOExt & ".directb2s", True)
                                If File.Exists(tmpLeftDir & "\" & DesFileWOExt & ".exe") Then File.Copy(tmpLeftDir & "\" & DesFileWOExt & ".exe", TableFolder & "\" & DesFileWOExt & ".exe", True)
                            End If
                            ' A table import always sets the game field to the table's base name.
                            ' B2S and ROM imports set it only when it is empty.
                            If DoB2S = False And DoROM = False Then
                                Ref.txtGame.Text = DesFileWOExt
                            Else
                                If Ref.txtGame.Text = "" Then
                                    Ref.txtGame.Text = DesFileWOExt
                                End If
                            End If
                        End If
                    End If
                    DeleteDirectory(Path.GetTempPath & "Unzipped7-Zip")
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Dispatches on the import list's selected item. Each media kind calls ImportFile with its
    ''' dialog filter and destination folder, and every call ends by revalidating the game. "- All
    ''' Online -" walks every later item of the list in auto mode, which reuses one overwrite answer
    ''' for the whole batch.
    ''' </summary>
    Public Sub ImportFile_(Ref As UserControl1, Auto As Boolean, ForceNoOverWrite As Boolean)

        Select Case LCase(Ref.DropImport.Items(Ref.DropImport.SelectedIndex).ToString)
            Case LCase("- All Online -")
                OverWriteFiles = False
                CancelOverWriteFiles = False
                SetOverWriteFiles = False
                ' ForceNoOverWrite marks the question as already settled while OverWriteFiles
                ' stays False. ImportFile therefore skips every existing file without asking.
                If ForceNoOverWrite = True Then SetOverWriteFiles = True
                If Form1Ref.LoseChangeMade(False) = False Then Exit Sub
                If ChangesMade = True Then
                    Dim yn As MsgBoxResult = MsgBox("Your changes need to be saved before continuing." & vbNewLine & vbNewLine & "Do you wish to save changes?", MsgBoxStyle.YesNoCancel, "Confirm save changes")
                    If yn = MsgBoxResult.Cancel Then Exit Sub
                    If yn = MsgBoxResult.Yes Then
                        Form1Ref.SaveSystem(LastSysSection, LastSys)
                    End If
                    ChangesMade = False
                End If
                ' Online mode needs a stored user name, a password that decrypts, and the "Login"
                ' "Enabled" setting, which is True by default. The INI is set to online first and
                ' reset to offline when these checks fail.
                INI.Write("GameListManager", "OnlineMode", "true")
                INI.Flush()
                If Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "U", "").ToString = "" Then
                    EnableOnlineMode = False
                Else
                    Dim Crypt As New SYC
                    Crypt.SymmProv(SYC.SymmProvEnum.DES)
                    Try
                        Dim P As String = Crypt.DESDecrypt(Split(Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "pass", "").ToString, "|||EE")(0), "YOUR_ENCRYPTION_KEY")
                        If IsON(INI.ReadString("Login", "Enabled", "True")) = True Then
                            EnableOnlineMode = True
                        Else
                            EnableOnlineMode = False
                        End If
                    Catch
                        EnableOnlineMode = False
                    End Try
                End If

                If EnableOnlineMode = False Then
                    EnableOnlineMode = False
                    INI.Write("GameListManager", "OnlineMode", "false")
                    INI.Flush()
                    MsgBox("Please configure RalveRix Online in the settings application to use the online media search and download feature.")
                    Exit Sub
                Else

                    Form1Ref.PanelDownloading.Visible = True
                    Form1Ref.PanelDownloading.Left = 0
                    Form1Ref.PanelDownloading.Top = Form1Ref.PanelTop.Height
                    Form1Ref.PanelDownloading.Width = Form1Ref.Width
                    Form1Ref.PanelDownloading.Height = Form1Ref.Height - Form1Ref.PanelTop.Height
                    Form1Ref.PanelDownloading.BringToFront()
                    Form1Ref.PanelTop.Enabled = False
                    Application.DoEvents()
                    ' Item 0 is skipped. Each remaining item is selected and imported with Auto
                    ' True, and the loop stops on exceeded bandwidth or a cancelled overwrite
                    ' question.
                    For i = 1 To Ref.DropImport.Items.Count - 1
                        Ref.DropImport.SelectedIndex = i
                        Application.DoEvents()
                        ImportFile_(Ref, True, False)
                        If BandWidthExceeded = True Then Exit For
                        If SetOverWriteFiles = True And CancelOverWriteFiles = True Then Exit For
                    Next
                    ' With ForceNoOverWrite the download panel stays up and the rest of the UI
                    ' stays disabled.
                    If ForceNoOverWrite = False Then
                        Form1Ref.PanelDownloading.Visible = False
                        Form1Ref.PanelList.Visible = True
                        Form1Ref.PanelTop.Enabled = True
                        Form1Ref.PanelList.Enabled = True
                    End If
                End If
            Case "dmd"
                ImportFile("DMD", "*.png;*.mp4;*.f4v", "DMD Images", Ref, False, False, Auto)
            Case "topper"
                ImportFile("Topper", "*.png;*.mp4;*.f4v", "Topper Images", Ref, False, False, Auto)
            Case "real dmd"
                If XDMD_EnableColor = True Then
                    ImportFile("Real DMD", "*.png;*.mp4;*.f4v;*.avi", "Real DMD Color Images", Ref, False, False, Auto)
                Else
                    ImportFile("Real DMD", "*.png;*.mp4;*.f4v;*.avi", "Real DMD Images", Ref, False, False, Auto)
                End If
            Case "backglass"
                ImportFile("Backglass", "*.png;*.mp4;*.f4v", "Backglass Images", Ref, False, False, Auto)
            Case "playfield"
                If DesktopMode = True Then
                    ImportFile("Playfield", "*.png;*.mp4;*.f4v", "Table Images Desktop", Ref, False, False, Auto)
                ElseIf (Reg.GetValueInt(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "lite", 0) = 1 OrElse IsON(INI.ReadString("Login", "UseLiteMedia", "False"))) And LCase(LastSysSection) = LCase("Visual Pinball") Then
                    ImportFile("Playfield", "*.png;*.mp4;*.f4v", "Table Videos Lite", Ref, False, False, Auto)
                Else
                    ImportFile("Playfield", "*.png;*.mp4;*.f4v", "Table Images", Ref, False, False, Auto)
                End If
            Case "wheel"
                If (Reg.GetValueInt(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "lite", 0) = 1 OrElse IsON(INI.ReadString("Login", "UseLiteMedia", "False"))) And LCase(LastSysSection) = LCase("Visual Pinball") Then
                    ImportFile("Wheel", "*.png", "Wheel Images Lite", Ref, False, False, Auto)
                Else
                    ImportFile("Wheel", "*.png", "Wheel Images", Ref, False, False, Auto)
                End If
            Case "audio"
                ImportFile("Audio", "*.ogg;*.mp3;*.wav", "Table Audio", Ref, False, False, Auto)
            ' Launch audio passes "Audio" as the asset kind, so its prompts read "Audio".
            Case "launch audio"
                ImportFile("Audio", "*.ogg;*.mp3;*.wav", "Launch Audio", Ref, False, False, Auto)
            Case "instructions"
                ImportFile("Instructions", "*.swf;*.png", "", Ref, True, False, Auto)
            ' Flyers pass an empty filter and folder because ImportFile's flyer paths use fixed
            ' folders and extensions.
            Case "flyer"
                ImportFile("Flyer", "", "", Ref, False, True, Auto)
        End Select
        ValidateGame(Ref.txtGame.Text, Ref.txtDesc.Text, Ref)
    End Sub
    ''' <summary>
    ''' Convenience overload that wraps the path in a DirectoryInfo.
    ''' </summary>
    Public Function GetAllFileSystemInfos(path As String, dirPattern As String, filePattern As String, Optional incdirs As Boolean = True) As FileSystemInfo()
        Return GetAllFileSystemInfos(New DirectoryInfo(path), dirPattern, filePattern, incdirs)
    End Function

    ''' <summary>
    ''' Returns the files matching each ";"-separated pattern, plus the sub-folders matching
    ''' dirPattern as DirectoryInfo entries. When incdirs is set it recurses into every sub-folder,
    ''' not only the matching ones. A null dirPattern lists no folders but still recurses. Folders
    ''' whose name contains "ystem volume" are not descended into, and DoEvents runs once per
    ''' folder.
    ''' </summary>
    Public Function GetAllFileSystemInfos(dirInfo As DirectoryInfo, ByVal dirPattern As String, ByVal filePattern As String, Optional ByVal incdirs As Boolean = True) As FileSystemInfo()
        If LCase(dirPattern) Like "*ystem volume*" Then
            Return Nothing
        End If
        If LCase(dirInfo.FullName) Like "*ystem volume*" Then
            incdirs = False
        End If

        Dim HasDirPattern As Boolean = (dirPattern IsNot Nothing)
        Dim HasFilePattern As Boolean = (filePattern IsNot Nothing)

        If HasDirPattern AndAlso dirPattern.Length = 0 Then dirPattern = "*.*"
        If HasFilePattern AndAlso filePattern.Length = 0 Then filePattern = "*.*"
        Dim Lst As New ArrayList
        Dim IncDirsList As New ArrayList
        ' Pick out the files.
        If HasFilePattern Then
            For Each p As String In filePattern.Split(";"c)
                Lst.AddRange(dirInfo.GetFiles(p))
            Next
        End If
        Application.DoEvents()
        If HasDirPattern Then
            For Each d As DirectoryInfo In dirInfo.GetDirectories(dirPattern)
                IncDirsList.Add(d.FullName)
            Next
        End If
        For Each d As DirectoryInfo In dirInfo.GetDirectories
            If IncDirsList.Contains(d.FullName) Then
                Lst.Add(d)
            End If
            If incdirs Then
                Lst.AddRange(GetAllFileSystemInfos(d, dirPattern, filePattern))
            End If
        Next
        Return Lst.ToArray(GetType(FileSystemInfo))
    End Function
    ''' <summary>
    ''' Copies the editable state of one game control into another: texts, ratings, check boxes and
    ''' size. Grid items are copied only when the source grid is enabled. The import buttons are
    ''' mirrored, and the ROM import button shows only when VPinMAMERomPath2 is set. The top
    ''' position is not copied.
    ''' </summary>
    Public Sub MakeUserControl1Copy(ByRef c As UserControl1, ByRef orig As UserControl1, name As String)
        c.NewlyAddedItem = orig.NewlyAddedItem
        c.Name = name
        c.lblMissing.Text = orig.lblMissing.Text
        c.AlternateEXE = orig.AlternateEXE
        c.SendKeysOnStart = orig.SendKeysOnStart
        c.SendKeysOnExit = orig.SendKeysOnExit
        c.txtDesc.Text = orig.txtDesc.Text
        c.txtGame.Text = orig.txtGame.Text
        c.txtManu.Text = orig.txtManu.Text
        c.txtType.Text = orig.txtType.Text
        c.txtYear.Text = orig.txtYear.Text
        If orig.DropGrid.Enabled = True Then
            c.DropGrid.Enabled = True
            c.DropGrid.Visible = True
            c.DropGrid.Items.Clear()
            For i = 0 To orig.DropGrid.Items.Count - 1
                c.DropGrid.Items.Add(orig.DropGrid.Items(i))
            Next
            c.DropGrid.SelectedIndex = orig.DropGrid.SelectedIndex
        Else
            c.DropGrid.Visible = False
            c.DropGrid.Enabled = False
        End If
        c.cmdROM.Text = orig.cmdROM.Text
        If orig.cmdROM.Enabled = True Then
            c.cmdROM.Visible = True
            c.cmdROM.Enabled = True
        Else
            c.cmdROM.Visible = False
            c.cmdROM.Enabled = False
        End If
        If orig.cmdImportB2S.Enabled = True Then
            c.cmdImportB2S.Enabled = True
            c.cmdImportB2S.Visible = True
            c.cmdImportTable.Visible = True
            If VPinMAMERomPath2 <> "" Then
                c.CmdImpRom.Visible = True
            Else
                c.CmdImpRom.Visible = False
            End If
        Else
            c.cmdImportB2S.Enabled = False
            c.cmdImportB2S.Visible = False
            c.cmdImportTable.Visible = False
            c.CmdImpRom.Visible = False
        End If
        c.DropRating.SelectedIndex = orig.DropRating.SelectedIndex
        c.chkHideDMD.Checked = orig.chkHideDMD.Checked
        c.chkHideTopper.Checked = orig.chkHideTopper.Checked
        c.chkHideBackGlass.Checked = orig.chkHideBackGlass.Checked
        c.chkEnabled.Checked = orig.chkEnabled.Checked
        c.Left = orig.Left
        c.Width = orig.Width
        c.Height = orig.Height
        ' The target's old image is disposed, and the source image is cloned rather than shared,
        ' so disposing either control's image later leaves the other intact.
        If c.PictureBox1.Image IsNot Nothing Then
            c.PictureBox1.Image.Dispose()
            c.PictureBox1.Image = Nothing
        End If
        If orig.PictureBox1.Image IsNot Nothing Then
            c.PictureBox1.Image = New Bitmap(orig.PictureBox1.Image)
        End If
    End Sub
End Module
