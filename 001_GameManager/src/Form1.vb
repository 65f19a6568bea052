''' <summary>
''' Manages the game lists of each pinball system. At load it reads settings from PinballX.ini,
''' fills the shared IPDB and ROM arrays, and builds DropSystem from the built-in and configured
''' systems and the extra XML lists in each system's folder. Choosing an entry reads that list's XML
''' into GameList and adds one row control per game to PanelList. Before rows are thrown away,
''' whether by switching, closing, or making a list, LoseChangeMade and then CheckAndSaveChanges
''' run, guarded by the ChangesMade and ChangesMadeNotComplete flags. LastSysIndex, LastSysSection
''' and LastSys record the shown list, so saving, reloading and deleting act on it.
''' </summary>
Public Class Form1
    ' The system name and the custom-list name ("" for the system's own list) of each DropSystem entry.
    Public ArrSystemNames As New ArrayList
    ''' <summary>
    ''' Kept at the same indexes as DropSystem.Items, so one selected index finds the system, its
    ''' custom list and its display text; LoadSystems clears all three together.
    ''' </summary>
    Public ArrCustomSystemNames As New ArrayList

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Form1Ref = Me
        ' Created first because every loader below and SystemIniSection read from it.
        INI = New inireadernet(Application.StartupPath & "\Config\PinballX.ini")
        EnableOnlineMode = INI.ReadBoolean("GameListManager", "OnlineMode", False)
        EnableFileMatching = INI.ReadBoolean("GameListManager", "EnableFileMatching", True)
        DesktopMode = INI.ReadBoolean("Display", "Desktop", False)
        XDMD_EnableColor = INI.ReadBoolean("XDMD", "EnableColor", False)
        LoadIPDBList()
        LoadVPinMAMEList()
        LoadSystems()
        ' Setting the index fires DropSystem_SelectedIndexChanged, which loads the first list;
        ' this works because LoadSystems left LastSysIndex at -1. The ROM list must already be
        ' loaded here, since NewRow reads VPinMAMERomPath2.
        If DropSystem.Items.Count > 0 Then DropSystem.SelectedIndex = 0
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' OrElse means the save question comes only after the user accepts losing incomplete rows;
        ' declining either one, or a failed save, keeps the form open.
        If LoseChangeMade(False) = False OrElse CheckAndSaveChanges(True) = False Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' IPDB.txt beside the program: one game a line, name, manufacturer, year and type separated by tabs.
    ''' </summary>
    Private Sub LoadIPDBList()
        Dim Lines() As String = {}
        If IO.File.Exists(Application.StartupPath & "\IPDB.txt") Then Lines = IO.File.ReadAllLines(Application.StartupPath & "\IPDB.txt")
        ' With no file, Lines stays empty and ReDim to -1 gives an empty array, so IPDBList is
        ' never left unset.
        ReDim IPDBList(Lines.Length - 1)
        For i As Integer = 0 To Lines.Length - 1
            ' The three extra tabs ensure at least four fields, so short lines get empty strings:
            ' "Name<tab>Maker" splits into Name, Maker, "", "", "".
            Dim Fields() As String = Split(Lines(i) & vbTab & vbTab & vbTab, vbTab)
            IPDBList(i).Name = Fields(0)
            IPDBList(i).Manufacturer = Fields(1)
            IPDBList(i).Year = Fields(2)
            IPDBList(i).GameType = Fields(3)
        Next
    End Sub

    ''' <summary>
    ''' The ROMs are the zip files in Visual Pinball's VPinMAME\roms folder, which the ROM import copies to.
    ''' </summary>
    Private Sub LoadVPinMAMEList()
        ' An empty WorkingPath gives "\VPinMAME\roms", which is then just a folder that may not
        ' exist.
        VPinMAMERomPath = INI.ReadString("VisualPinball", "WorkingPath", "") & "\VPinMAME\roms"
        VPinMAMERomPath2 = ""
        Dim Roms() As String = {}
        If SafeDirectoryExists(VPinMAMERomPath) Then
            ' VPinMAMERomPath2 is set only when the folder exists; NewRow shows the ROM import
            ' button only when it is non-empty.
            VPinMAMERomPath2 = VPinMAMERomPath
            Roms = IO.Directory.GetFiles(VPinMAMERomPath2, "*.zip")
        End If
        Array.Sort(Roms)
        ReDim VPinMAMEList(Roms.Length - 1)
        ReDim VPinMAMEListInternal(Roms.Length - 1)
        For i As Integer = 0 To Roms.Length - 1
            VPinMAMEList(i) = IO.Path.GetFileNameWithoutExtension(Roms(i))
            ' For example, "abc" becomes "abc--||==abc".
            VPinMAMEListInternal(i) = VPinMAMEList(i) & "--||==" & VPinMAMEList(i)
        Next
    End Sub

    Public Sub LoadSystems()
        ' Reset so the next selection is never mistaken for the list already shown by the equality
        ' check in DropSystem_SelectedIndexChanged.
        LastSysIndex = -1
        ArrSystemNames.Clear()
        ArrCustomSystemNames.Clear()
        DropSystem.Items.Clear()
        AddSystem("Visual Pinball")
        AddSystem("Future Pinball")
        ' Sections System_1 to System_20 are checked in order, and ones without a Name are
        ' skipped, so a dropdown position does not match a section number.
        For i As Integer = 1 To 20
            Dim SystemName As String = INI.ReadString("System_" & i.ToString, "Name", "")
            If SystemName <> "" Then AddSystem(SystemName)
        Next
    End Sub

    Private Sub AddSystem(ByVal SystemName As String)
        ArrSystemNames.Add(SystemName)
        ArrCustomSystemNames.Add("")
        DropSystem.Items.Add(SystemName)
        If SafeDirectoryExists(Application.StartupPath & "\Databases\" & SystemName) = False Then Exit Sub
        ' Each XML file other than the system's own list becomes an extra entry under the same
        ' system. For example, Favorites.xml in Databases\Visual Pinball adds "Favorites", while
        ' "visual pinball.xml" matches case-insensitively and is not repeated.
        For Each ListFile As String In IO.Directory.GetFiles(Application.StartupPath & "\Databases\" & SystemName, "*.xml")
            Dim ListName As String = IO.Path.GetFileNameWithoutExtension(ListFile)
            If LCase(ListName) <> LCase(SystemName) Then
                ArrSystemNames.Add(SystemName)
                ArrCustomSystemNames.Add(ListName)
                DropSystem.Items.Add(ListName)
            End If
        Next
    End Sub

    Private Function SystemIniSection(ByVal SystemName As String) As String
        ' The two built-in systems map to the sections "VisualPinball" and "FuturePinball". A
        ' configured system maps to the first System_n whose Name matches exactly, case included;
        ' with no match the result is "".
        If LCase(SystemName) = "visual pinball" Or LCase(SystemName) = "future pinball" Then Return Replace(SystemName, " ", "")
        For i As Integer = 1 To 20
            If INI.ReadString("System_" & i.ToString, "Name", "") = SystemName Then Return "System_" & i.ToString
        Next
        Return ""
    End Function

    Private Sub DropSystem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropSystem.SelectedIndexChanged
        ' This check also stops re-entry when LoadSystem puts the old index back after a cancel,
        ' so the user is not asked twice.
        If DropSystem.SelectedIndex < 0 OrElse DropSystem.SelectedIndex = LastSysIndex Then Exit Sub
        LoadSystem(ArrSystemNames(DropSystem.SelectedIndex).ToString, DropSystem.Items(DropSystem.SelectedIndex).ToString, ArrCustomSystemNames(DropSystem.SelectedIndex).ToString, True)
    End Sub

    ''' <summary>
    ''' Shows the list Databases\SystemName\(CustomList or SystemName).xml, one row a game. With
    ''' CheckChanges the pending changes are offered for saving first, and a cancel keeps the list shown.
    ''' </summary>
    Public Sub LoadSystem(ByVal SystemName As String, ByVal DisplayName As String, ByVal CustomList As String, ByVal CheckChanges As Boolean)
        If CheckChanges = True Then
            If LoseChangeMade(False) = False OrElse CheckAndSaveChanges(True) = False Then
                ' Putting the previous index back keeps the dropdown on the list that is still
                ' shown.
                DropSystem.SelectedIndex = LastSysIndex
                Exit Sub
            End If
        End If
        LastSysIndex = DropSystem.SelectedIndex
        LastSysSection = SystemName
        LastSys = SystemName
        ' LastSysSection is the folder and LastSys is the file name. For system "Future Pinball"
        ' with list "Favorites", that gives Databases\Future Pinball\Favorites.xml.
        If CustomList <> "" Then LastSys = CustomList
        LastSysIniSection = SystemIniSection(SystemName)
        Me.Text = "Game Manager - " & DisplayName
        ' Cleared so that file-match data from the previous system does not carry over.
        ArrFileMatchFiles.Clear()
        ArrFileMatchFilesForSearching.Clear()
        ArrFileMatchNames.Clear()
        ArrFileMatchNamesStr = {}
        ArrFileMatchNamesStrIndex = {}
        ArrFileMatchNamesIndex = {}

        PanelList.SuspendLayout()
        ' Dispose removes the control from the collection, so index 0 is taken again each time
        ' until it is empty.
        While PanelList.Controls.Count > 0
            PanelList.Controls(0).Dispose()
        End While
        If CustomList <> "" Then
            Dim Header As New UserControl2
            Header.ItemLabel.Text = CustomList & " (" & SystemName & ")"
            ' The header's button goes through the same removal routine as row delete buttons;
            ' RemoveMarkedRows then acts on whatever is marked.
            AddHandler Header.Button1.Click, AddressOf RemoveMarkedRows
            PanelList.Controls.Add(Header)
        End If

        Dim DbFile As String = Application.StartupPath & "\Databases\" & LastSysSection & "\" & LastSys & ".xml"
        Dim Games As New List(Of XElement)
        ' A missing file gives an empty list. XElement.Parse throws on text that is not
        ' well-formed XML.
        If IO.File.Exists(DbFile) Then Games.AddRange(XElement.Parse(IO.File.ReadAllText(DbFile)).Elements("Game"))
        ReDim GameList(Games.Count - 1)
        For i As Integer = 0 To Games.Count - 1
            With GameList(i)
                .RomName = Field(Games(i), "RomName")
                .GameName = Field(Games(i), "GameName")
                .Manufacturer = Field(Games(i), "Manufacturer")
                .year = Field(Games(i), "year")
                .Type = Field(Games(i), "Type")
                ' Val of a missing or non-numeric rating gives 0.
                .Rating = Val(Field(Games(i), "Rating"))
                ' Only the text "false" disables a game, so a game without the element is enabled.
                ' The Hide flags below are the reverse: only "true" sets them.
                .Enabled = LCase(Field(Games(i), "Enabled")) <> "false"
                .HideDMD = LCase(Field(Games(i), "HideDMD")) = "true"
                .HideBackglass = LCase(Field(Games(i), "HideBackglass")) = "true"
                .HideTopper = LCase(Field(Games(i), "HideTopper")) = "true"
                .ROM = Field(Games(i), "ROM")
                .Grid = Field(Games(i), "Grid")
                .AlternateExe = Field(Games(i), "AlternateExe")
                .SendKeysOnStart = Field(Games(i), "SendKeysOnStart")
                .SendKeysOnExit = Field(Games(i), "SendKeysOnExit")
                .System = LastSysIniSection
                .SystemFolder = LastSysSection
                .CustomList = CustomList
                ' Only configured systems (System_n sections) count as custom; the built-in ones
                ' and an unknown system do not.
                .Custom = LastSysIniSection.StartsWith("System_")
                .StrippedRomName = StripName(.RomName)
                .StrippedGameName = StripName(.GameName)
            End With
            PanelList.Controls.Add(NewRow(GameList(i)))
        Next
        PanelList.ResumeLayout()
        ' The rows were just built from the file, so nothing is pending.
        ChangesMade = False
        ChangesMadeNotComplete = False
    End Sub

    Private Function Field(ByVal Game As XElement, ByVal Name As String) As String
        If Game.Element(Name) Is Nothing Then Return ""
        Return Game.Element(Name).Value
    End Function

    Private Function StripName(ByVal s As String) As String
        ' The name is cut before the first "(" and then before the first "[" and trimmed; a
        ' bracket in the first position is kept. For example, "Attack from Mars (Bally 1995)"
        ' becomes "Attack from Mars".
        If InStr(s, "(") > 1 Then s = Trim(Mid(s, 1, InStr(s, "(") - 1))
        If InStr(s, "[") > 1 Then s = Trim(Mid(s, 1, InStr(s, "[") - 1))
        Return s
    End Function

    Private Function NewRow(ByVal Game As _GameList) As UserControl1
        Dim Row As New UserControl1
        Row.txtGame.Text = Game.RomName
        Row.txtDesc.Text = Game.GameName
        Row.txtManu.Text = Game.Manufacturer
        Row.txtYear.Text = Game.year
        Row.txtType.Text = Game.Type
        Row.DropRating.SelectedIndex = Game.Rating
        Row.chkEnabled.Checked = Game.Enabled
        Row.chkHideDMD.Checked = Game.HideDMD
        Row.chkHideBackGlass.Checked = Game.HideBackglass
        Row.chkHideTopper.Checked = Game.HideTopper
        Row.AlternateEXE = Game.AlternateExe
        Row.SendKeysOnStart = Game.SendKeysOnStart
        Row.SendKeysOnExit = Game.SendKeysOnExit
        ' Visual Pinball rows pick a VPinMAME ROM and import tables; the other systems' rows pick a grid.
        Dim IsVP As Boolean = (LastSysIniSection = "VisualPinball")
        ' An empty ROM leaves the button's own caption, which SaveSystem reads back as "ROM" and
        ' stores as empty.
        If Game.ROM <> "" Then Row.cmdROM.Text = Game.ROM
        Row.cmdROM.Visible = IsVP
        Row.cmdROM.Enabled = IsVP
        Row.cmdImportTable.Visible = IsVP
        Row.cmdImportB2S.Visible = IsVP
        Row.cmdImportB2S.Enabled = IsVP
        ' The ROM import button also needs the roms folder found by LoadVPinMAMEList.
        Row.CmdImpRom.Visible = IsVP And VPinMAMERomPath2 <> ""
        Row.DropGrid.Visible = Not IsVP
        Row.DropGrid.Enabled = Not IsVP
        ' The choices are "" and 1 to 20. A stored Grid value outside these leaves nothing
        ' selected.
        Row.DropGrid.Items.Add("")
        For i As Integer = 1 To 20
            Row.DropGrid.Items.Add(i.ToString)
        Next
        Row.DropGrid.SelectedItem = Game.Grid
        Dim Wheel As String = ""
        ' The wheel image is looked up by game name, with invalid file-name characters replaced,
        ' in the system's Media\...\Wheel Images folder.
        If Game.GameName <> "" Then Wheel = FindFile(Application.StartupPath & "\Media\" & LastSysSection & "\Wheel Images\", ReplaceInvalidFileChars(Game.GameName), ReplaceInvalidFileChars(Game.GameName), ".png")
        If Wheel <> "" Then
            Try
                ' Loading from bytes in memory means the image file itself is not kept open.
                Using oImg As New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(Wheel)))
                    ' The thumbnail is 1/4.2 of the original: 400x300 becomes 95x71 after CInt
                    ' rounds 95.24 and 71.43.
                    Dim newImg As New Bitmap(CInt(oImg.Width / 4.2), CInt(oImg.Height / 4.2))
                    Using g As Graphics = Graphics.FromImage(newImg)
                        g.DrawImage(oImg, New Rectangle(0, 0, newImg.Width, newImg.Height))
                    End Using
                    ' newImg is not disposed because the PictureBox keeps using it; only the
                    ' full-size oImg is released.
                    Row.PictureBox1.Image = newImg
                End Using
            Catch
            End Try
        End If
        ValidateGame(Row.txtGame.Text, Row.txtDesc.Text, Row)
        AddHandler Row.cmdDelete.Click, AddressOf RemoveMarkedRows
        Return Row
    End Function

    ''' <summary>
    ''' Writes the complete rows (game and description filled in) to Databases\Section\Sys.xml.
    ''' </summary>
    Public Function SaveSystem(ByVal Section As String, ByVal Sys As String) As Boolean
        Dim Doc As New XElement("GameList")
        For Each Row As UserControl1 In PanelList.Controls.OfType(Of UserControl1)()
            ' Rows missing a game or a description are left out; LoseChangeMade warns about
            ' exactly these rows.
            If Row.txtGame.Text <> "" And Row.txtDesc.Text <> "" Then
                Dim ROM As String = Row.cmdROM.Text
                If ROM = "ROM" Then ROM = ""
                Doc.Add(New XElement("Game", _
                    New XElement("RomName", Row.txtGame.Text), _
                    New XElement("GameName", Row.txtDesc.Text), _
                    New XElement("Manufacturer", Row.txtManu.Text), _
                    New XElement("year", Row.txtYear.Text), _
                    New XElement("Type", Row.txtType.Text), _
                    New XElement("Rating", Row.DropRating.SelectedIndex), _
                    New XElement("Enabled", Row.chkEnabled.Checked), _
                    New XElement("HideDMD", Row.chkHideDMD.Checked), _
                    New XElement("HideBackglass", Row.chkHideBackGlass.Checked), _
                    New XElement("HideTopper", Row.chkHideTopper.Checked), _
                    New XElement("ROM", ROM), _
                    New XElement("Grid", Row.DropGrid.Text), _
                    New XElement("AlternateExe", Row.AlternateEXE), _
                    New XElement("SendKeysOnStart", Row.SendKeysOnStart), _
                    New XElement("SendKeysOnExit", Row.SendKeysOnExit)))
            End If
        Next
        Try
            ' Makes the system's folder if it is missing, so a first save to it succeeds.
            IO.Directory.CreateDirectory(Application.StartupPath & "\Databases\" & Section)
            IO.File.WriteAllText(Application.StartupPath & "\Databases\" & Section & "\" & Sys & ".xml", Doc.ToString)
        Catch ex As Exception
            MsgBox("The list could not be saved." & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "Save")
            ' ChangesMade stays set, so a failed save keeps the changes counted as pending.
            Return False
        End Try
        ChangesMade = False
        Return True
    End Function

    ''' <summary>
    ''' True to go on. Rows missing a game or a description can't be saved: while any is left the
    ''' user is warned that they will be lost, unless Silent.
    ''' </summary>
    Public Function LoseChangeMade(ByVal Silent As Boolean) As Boolean
        ' Silent skips the check entirely, as does having no incomplete edits.
        If ChangesMadeNotComplete = False Or Silent = True Then Return True
        For Each Row As UserControl1 In PanelList.Controls.OfType(Of UserControl1)()
            If Row.txtGame.Text = "" Or Row.txtDesc.Text = "" Then
                ' This returns at the first incomplete row, leaving ChangesMadeNotComplete set, so
                ' the warning comes back next time. The flag is cleared only when no incomplete
                ' row remains.
                Return MsgBox("Games without a table file or a description can't be saved and will be lost." & vbNewLine & vbNewLine & "Do you wish to continue?", MsgBoxStyle.OkCancel, "Incomplete games") = MsgBoxResult.Ok
            End If
        Next
        ChangesMadeNotComplete = False
        Return True
    End Function

    ''' <summary>
    ''' Saves pending changes after asking. With AllowDiscard the user may also go on without saving;
    ''' otherwise declining, like a cancel or a failed save, gives False.
    ''' </summary>
    Public Function CheckAndSaveChanges(ByVal AllowDiscard As Boolean) As Boolean
        If ChangesMade = False Then Return True
        Dim yn As MsgBoxResult
        If AllowDiscard = True Then
            yn = MsgBox("Do you wish to save changes?", MsgBoxStyle.YesNoCancel, "Confirm save changes")
            If yn = MsgBoxResult.No Then
                ChangesMade = False
                Return True
            End If
        Else
            yn = MsgBox("Your changes need to be saved before continuing." & vbNewLine & vbNewLine & "Do you wish to save changes?", MsgBoxStyle.YesNo, "Confirm save changes")
        End If
        ' In the discard case, Cancel ends here with False; in the other case, No does.
        If yn <> MsgBoxResult.Yes Then Return False
        ' Always saves the list that is shown, never the one about to be selected.
        Return SaveSystem(LastSysSection, LastSys)
    End Function

    ''' <summary>
    ''' The rows' delete buttons only mark the row (ControlToDelete) or the custom list's header
    ''' (ControlToDeleteGroup); the marked one is removed here. Removing the header deletes the list.
    ''' </summary>
    Private Sub RemoveMarkedRows(ByVal sender As Object, ByVal e As EventArgs)
        If ControlToDelete IsNot Nothing Then
            ' Disposing removes the row from PanelList; its changes are only lost once the list is
            ' saved.
            ControlToDelete.Dispose()
            ControlToDelete = Nothing
            ControlToDeleteName = ""
        End If
        If ControlToDeleteGroup IsNot Nothing Then
            ' Cleared before asking, so that a cancel does not leave the header marked for the
            ' next click.
            ControlToDeleteGroup = Nothing
            If MsgBox("Do you wish to remove the list " & LastSys & "?", MsgBoxStyle.OkCancel, "Remove list") = MsgBoxResult.Cancel Then Exit Sub
            IO.File.Delete(Application.StartupPath & "\Databases\" & LastSysSection & "\" & LastSys & ".xml")
            ' The flags are cleared so deleting the list does not prompt to save it.
            ChangesMade = False
            ChangesMadeNotComplete = False
            LoadSystems()
            ' Selects the system's own list by its display name; because LoadSystems reset
            ' LastSysIndex, the selection reloads it.
            DropSystem.SelectedIndex = DropSystem.Items.IndexOf(LastSysSection)
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim Game As New _GameList
        ' New games are enabled, matching LoadSystem's default for a missing Enabled element.
        Game.Enabled = True
        Dim Row As UserControl1 = NewRow(Game)
        Row.NewlyAddedItem = True
        PanelList.Controls.Add(Row)
        PanelList.ScrollControlIntoView(Row)
        Row.txtGame.Focus()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If LoseChangeMade(False) = False Then Exit Sub
        If SaveSystem(LastSysSection, LastSys) = True Then
            ' Reloading after a successful save rebuilds GameList from the file, which drops
            ' incomplete rows; CheckChanges is False because nothing is pending.
            LoadSystem(ArrSystemNames(LastSysIndex).ToString, DropSystem.Items(LastSysIndex).ToString, ArrCustomSystemNames(LastSysIndex).ToString, False)
        End If
    End Sub

    ''' <summary>
    ''' A new, empty custom list Databases\System\Name.xml (the system's folder is made when missing).
    ''' </summary>
    Private Sub cmdNewList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewList.Click
        If LoseChangeMade(False) = False OrElse CheckAndSaveChanges(True) = False Then Exit Sub
        Form2.loadform(True)
        Form2.ShowDialog()
        ' SelecteFile, read after the dialog closes, holds the chosen system; if it is empty,
        ' nothing happens.
        If SelecteFile = "" Then Exit Sub
        Dim SystemName As String = SelecteFile
        Dim ListName As String = ReplaceInvalidFileChars(Trim(InputBox("Name of the new list:", "New List")))
        If ListName = "" Then Exit Sub
        Dim ListFile As String = Application.StartupPath & "\Databases\" & SystemName & "\" & ListName & ".xml"
        IO.Directory.CreateDirectory(Application.StartupPath & "\Databases\" & SystemName)
        ' An existing file is not overwritten, so entering an existing name just selects that
        ' list.
        If IO.File.Exists(ListFile) = False Then IO.File.WriteAllText(ListFile, New XElement("GameList").ToString)
        ChangesMade = False
        ChangesMadeNotComplete = False
        LoadSystems()
        For i As Integer = 0 To ArrSystemNames.Count - 1
            ' The list name is compared case-insensitively. A name equal to the system's own name
            ' matches nothing, because that entry's custom name is "".
            If ArrSystemNames(i).ToString = SystemName And LCase(ArrCustomSystemNames(i).ToString) = LCase(ListName) Then DropSystem.SelectedIndex = i
        Next
    End Sub

    Private Sub cmdVideos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVideos.Click
        FormVideo.ShowDialog()
    End Sub
End Class
