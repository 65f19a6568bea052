
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class MainWindowTests
    ''' <summary>
    ''' Three games for the Visual Pinball list. The first has every field, the second is disabled
    ''' with HideDMD and rating 5, and the third has only a RomName and GameName, so missing fields
    ''' show their defaults.
    ''' </summary>
    Private Const ThreeGames As String = "<GameList>" &
        "<Game><RomName>AFM</RomName><GameName>Attack from Mars (Bally 1995)</GameName><Manufacturer>Bally</Manufacturer><year>1995</year><Type>SS</Type><Rating>4</Rating><Enabled>true</Enabled><ROM>afm_113b</ROM></Game>" &
        "<Game><RomName>TZ</RomName><GameName>Twilight Zone (Bally 1993)</GameName><Rating>5</Rating><Enabled>false</Enabled><HideDMD>true</HideDMD></Game>" &
        "<Game><RomName>MM</RomName><GameName>Medieval Madness (Williams 1997)</GameName></Game></GameList>"
    ''' <summary>
    ''' The path is relative to the Databases folder, as MakeAppFolder takes it; VPFile is the same
    ''' file under the application folder.
    ''' </summary>
    Private Const VPList As String = "Visual Pinball/Visual Pinball.xml"
    Private ReadOnly VPFile As String = "/Databases/" & VPList

    ''' <summary>
    ''' Reads the saved list back from disk and gives the descriptions in file order, so a test can
    ''' check what a save wrote.
    ''' </summary>
    Private Function SavedDescriptions() As String()
        Return XElement.Load(Root() & VPFile).Elements("Game").Select(Function(G) G.Element("GameName").Value).ToArray()
    End Function

    <Fact>
    Public Sub SYCDecryptsWhatDESEncryptedWithTheSameKey()
        ' The key text is cut to DES's 8 bytes; the IV is the same bytes.
        Dim KeyBytes() As Byte = Text.Encoding.ASCII.GetBytes("YOUR_ENC")
        Dim Plain() As Byte = Text.Encoding.UTF8.GetBytes("secret pass")
        ' The cipher text is given as Base64, the form DESDecrypt takes, so only the key handling
        ' differs between the two sides.
        Dim Source As String = Convert.ToBase64String(New DESCryptoServiceProvider().CreateEncryptor(KeyBytes, KeyBytes).TransformFinalBlock(Plain, 0, Plain.Length))
        Dim Crypt As New SYC
        ' DES has to be chosen before DESDecrypt is called.
        Crypt.SymmProv(SYC.SymmProvEnum.DES)
        Assert.Equal("secret pass", Crypt.DESDecrypt(Source, "YOUR_ENCRYPTION_KEY"))
    End Sub

    <Fact>
    Public Sub RegistryReadsGiveTheValueOrTheDefault()
        Dim SubKey As String = "Software\GameManager Tests"
        ' This test needs no application folder, so it runs in the test runner and writes its own
        ' subkey under the current user.
        Using K As RegistryKey = Registry.CurrentUser.CreateSubKey(SubKey)
            K.SetValue("U", "player")
            K.SetValue("lite", 1)
        End Using
        Try
            Dim Reg As New CRegistry
            Assert.Equal("player", Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, SubKey, "U", ""))
            Assert.Equal("none", Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, SubKey, "pass", "none"))
            ' A missing value and a missing subkey both fall back to the default passed in.
            Assert.Equal("none", Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, SubKey & "\Missing", "U", "none"))
            Assert.Equal(1, Reg.GetValueInt(CRegistry.RootKey.HKEY_CURRENT_USER, SubKey, "lite", 0))
            Assert.Equal(7, Reg.GetValueInt(CRegistry.RootKey.HKEY_CURRENT_USER, SubKey & "\Missing", "lite", 7))
        Finally
            ' The subkey is removed even when an assertion fails, so a later run does not find the
            ' old values.
            Registry.CurrentUser.DeleteSubKeyTree(SubKey)
        End Try
    End Sub

    <Fact>
    Public Sub ListLoadsIntoRowsAndSavesBack()
        ' In the test runner this starts a child process and returns True; in the child it returns
        ' False, and the test body runs there.
        If RanInAppFolder(Me) Then Return
        MakeAppFolder(VPList, ThreeGames)
        Directory.CreateDirectory(Root() & "/MEDIA/Visual Pinball/Wheel Images")
        ' Only Attack from Mars gets a wheel image, so its row and the Twilight Zone row report
        ' different missing media.
        Using Wheel As New Bitmap(42, 21)
            Wheel.Save(Root() & "/MEDIA/Visual Pinball/Wheel Images/Attack from Mars (Bally 1995).png", Imaging.ImageFormat.Png)
        End Using
        Dim Window As Form1 = OpenMainWindow()
        Dim R As List(Of UserControl1) = Rows(Window)
        Assert.Equal({"AFM", "TZ", "MM"}, R.Select(Function(Row) Row.txtGame.Text))
        ' The 42 by 21 wheel shows in the row as an image 10 wide, not at the file's own size.
        Assert.Equal(10, R(0).PictureBox1.Image.Width)
        Assert.StartsWith("Missing: Playfield, Backglass", R(0).lblMissing.Text)
        Assert.StartsWith("Missing: Wheel, Playfield", R(1).lblMissing.Text)
        Assert.Equal("afm_113b", R(0).cmdROM.Text)
        ' Rating 4 gives index 4, so the drop-down index equals the stored rating.
        Assert.Equal(4, R(0).DropRating.SelectedIndex)
        Assert.False(R(1).chkEnabled.Checked)
        Assert.True(R(1).chkHideDMD.Checked)
        Assert.Equal("TZ", GameList(1).RomName)
        ' GameList is in file order, so index 1 is TZ, and System holds the ini section name
        ' VisualPinball, not the shown name.
        Assert.Equal("VisualPinball", GameList(1).System)
        Assert.Equal("Medieval Madness", GameList(2).StrippedGameName)
        ' Loading a list by itself must not count as a change.
        Assert.False(ChangesMade Or ChangesMadeNotComplete)

        R(1).txtDesc.Text = "Twilight Zone (Midway 1993)"
        Assert.True(ChangesMade)
        Assert.True(Window.SaveSystem(LastSysSection, LastSys))
        Assert.False(ChangesMade)
        Assert.Equal("Twilight Zone (Midway 1993)", SavedDescriptions()(1))

        ' Loading again from disk shows that the fields that were not edited (rating, Enabled,
        ' HideDMD, ROM) survive the save. MM had no ROM, so its button shows the word ROM.
        Window.LoadSystem("Visual Pinball", "Visual Pinball", "", False)
        R = Rows(Window)
        Assert.Equal("Twilight Zone (Midway 1993)", R(1).txtDesc.Text)
        Assert.Equal(5, R(1).DropRating.SelectedIndex)
        Assert.False(R(1).chkEnabled.Checked)
        Assert.True(R(1).chkHideDMD.Checked)
        Assert.Equal("afm_113b", R(0).cmdROM.Text)
        Assert.Equal("ROM", R(2).cmdROM.Text)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheMarkedRow()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder(VPList, ThreeGames)
        Dim Window As Form1 = OpenMainWindow()
        Rows(Window)(1).cmdDelete.PerformClick()
        Assert.Equal({"AFM", "MM"}, Rows(Window).Select(Function(Row) Row.txtGame.Text))
        ' After a delete, the marked row must not stay marked.
        Assert.Null(ControlToDelete)
        Assert.True(ChangesMade)
        Window.cmdSave.PerformClick()
        Assert.Equal({"Attack from Mars (Bally 1995)", "Medieval Madness (Williams 1997)"}, SavedDescriptions())

        ' A new row that was never filled in goes without counting as a change.
        Window.cmdAdd.PerformClick()
        ' The two remaining rows plus the added one make 3.
        Assert.Equal(3, Rows(Window).Count)
        Rows(Window)(2).cmdDelete.PerformClick()
        Assert.Equal(2, Rows(Window).Count)
        Assert.False(ChangesMade)
    End Sub

    <Fact>
    Public Sub PendingChangesAreAskedForBeforeTheyAreLost()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder(VPList, ThreeGames)
        Dim Window As Form1 = OpenMainWindow()
        ' An empty added row sets ChangesMadeNotComplete, not ChangesMade.
        Window.cmdAdd.PerformClick()
        Assert.True(ChangesMadeNotComplete)
        ' Answer must be set up before the call, because the message box is modal and the call
        ' returns only once the box is closed.
        Answer("Cancel")
        Assert.False(Window.LoseChangeMade(False))
        Answer("OK")
        Assert.True(Window.LoseChangeMade(False))
        ' The added row is index 3, after the three loaded rows.
        Dim Added As UserControl1 = Rows(Window)(3)
        Added.txtGame.Text = "FH"
        Added.txtDesc.Text = "Funhouse (Williams 1990)"
        ' No row is incomplete any more: no question, and the flag is cleared.
        Assert.True(Window.LoseChangeMade(False))
        Assert.False(ChangesMadeNotComplete)

        Answer("No")
        ' No leaves the file alone: it still holds the three games. Yes then saves the added one
        ' too, for 4.
        Assert.False(Window.CheckAndSaveChanges(False))
        Assert.Equal(3, SavedDescriptions().Length)
        Answer("Yes")
        Assert.True(Window.CheckAndSaveChanges(False))
        Assert.Equal(4, SavedDescriptions().Length)
        Assert.False(ChangesMade)

        ' Switching lists: Cancel keeps the list and its edit, No drops the edit.
        Rows(Window)(0).txtDesc.Text = "Changed"
        Answer("Cancel")
        ' Changing the selection asks first; Cancel sets the selection back to 0.
        Window.DropSystem.SelectedIndex = 1
        Assert.Equal(0, Window.DropSystem.SelectedIndex)
        Assert.Equal("Changed", Rows(Window)(0).txtDesc.Text)
        Answer("No")
        Window.DropSystem.SelectedIndex = 1
        Assert.Equal("Future Pinball", LastSysSection)
        ' Future Pinball has no database, so its list has no rows.
        Assert.Empty(Rows(Window))
        Assert.False(ChangesMade)
        Assert.DoesNotContain("Changed", SavedDescriptions())
    End Sub

    <Fact>
    Public Sub PickersListTheIPDBGamesAndTheROMs()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder(VPList, ThreeGames)
        ' Only the .zip files count as ROMs, shown without their extension and in name order;
        ' readme.txt is left out.
        File.WriteAllText(Root() & "/VP/VPinMAME/roms/tz_92.zip", "")
        File.WriteAllText(Root() & "/VP/VPinMAME/roms/afm_113b.zip", "")
        File.WriteAllText(Root() & "/VP/VPinMAME/roms/readme.txt", "")
        Dim Window As Form1 = OpenMainWindow()
        ' IPDB.txt sits beside the exe and reaches the application folder because RanInAppFolder
        ' copies every file of the test folder; there is one entry per line.
        Assert.Equal(File.ReadAllLines(Root() & "/IPDB.txt").Length, IPDBList.Length)
        Assert.Equal({"afm_113b", "tz_92"}, VPinMAMEList)
        Dim Row As UserControl1 = Rows(Window)(2)

        PickInList("Funhouse (Williams 1990)")
        Row.Button2.PerformClick()
        ' Picking an IPDB game fills the manufacturer, year and type as well as the description.
        Assert.Equal({"Williams", "1990", "SS"}, {Row.txtManu.Text, Row.txtYear.Text, Row.txtType.Text})
        Assert.Equal("Funhouse (Williams 1990)", Row.txtDesc.Text)

        PickInList("tz_92")
        Row.cmdROM.PerformClick()
        Assert.Equal("tz_92", Row.cmdROM.Text)
        ' Button3 on the list dialog clears the ROM, and the button shows the ROM placeholder
        ' again.
        WhenOpen("Form2", Sub(F) CType(F, Form2).Button3.PerformClick())
        Row.cmdROM.PerformClick()
        Assert.Equal("ROM", Row.cmdROM.Text)
    End Sub

    <Fact>
    Public Sub CustomListsAreNewAndRemovedPerSystem()
        If RanInAppFolder(Me) Then Return
        MakeAppFolder(VPList, ThreeGames, "MAME/MAME.xml", "<GameList><Game><RomName>pacman</RomName><GameName>Pac-Man</GameName><Grid>3</Grid></Game></GameList>")
        Dim Window As Form1 = OpenMainWindow()
        ' The systems come from PinballX.ini in its order; System_1 is shown by its Name, MAME.
        Assert.Equal({"Visual Pinball", "Future Pinball", "MAME"}, Window.DropSystem.Items.Cast(Of String)())

        Dim Offered As New List(Of String)
        PickInList("MAME", Offered)
        ' The plain Form is the name prompt, which is filled in and confirmed with its OK button.
        WhenOpen("Form", Sub(F)
                             F.Controls.OfType(Of TextBox)().First().Text = "Favorites"
                             F.Controls.OfType(Of Button)().First(Function(B) B.DialogResult = DialogResult.OK).PerformClick()
                         End Sub)
        Window.cmdNewList.PerformClick()
        ' Offered records what the system picker listed: the same three systems.
        Assert.Equal({"Visual Pinball", "Future Pinball", "MAME"}, Offered)
        Assert.True(File.Exists(Root() & "/Databases/MAME/Favorites.xml"))
        Assert.Equal({"Visual Pinball", "Future Pinball", "MAME", "Favorites"}, Window.DropSystem.Items.Cast(Of String)())
        Assert.Equal(3, Window.DropSystem.SelectedIndex)
        ' The new list is added at index 3, and ArrSystemNames maps that index back to its system,
        ' MAME. LastSys is the list's name.
        Assert.Equal("MAME", Window.ArrSystemNames(3))
        Assert.Equal("Favorites", LastSys)

        Dim Header As UserControl2 = Window.PanelList.Controls.OfType(Of UserControl2)().Single()
        Answer("OK")
        ' The single header control's Button1 removes the current custom list once OK is pressed;
        ' then MAME's own list is loaded, with its Grid value 3.
        Header.Button1.PerformClick()
        Assert.False(File.Exists(Root() & "/Databases/MAME/Favorites.xml"))
        Assert.Equal("MAME", LastSys)
        Assert.Equal("3", Rows(Window).Single().DropGrid.Text)

        ' A system without a database folder yet gets one.
        Assert.False(Directory.Exists(Root() & "/Databases/Future Pinball"))
        PickInList("Future Pinball")
        WhenOpen("Form", Sub(F)
                             F.Controls.OfType(Of TextBox)().First().Text = "FP Faves"
                             F.Controls.OfType(Of Button)().First(Function(B) B.DialogResult = DialogResult.OK).PerformClick()
                         End Sub)
        Window.cmdNewList.PerformClick()
        ' A new list starts as an empty GameList element.
        Assert.Equal("<GameList />", File.ReadAllText(Root() & "/Databases/Future Pinball/FP Faves.xml"))
        Assert.Equal("FP Faves", Window.DropSystem.SelectedItem)
        Assert.Equal("Future Pinball", Window.ArrSystemNames(Window.DropSystem.SelectedIndex))
    End Sub
End Class
