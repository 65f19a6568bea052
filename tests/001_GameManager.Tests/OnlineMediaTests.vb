
''' <summary>
''' Exercises downloading media from an online service. A local HTTP service serves the files under
''' Root/service on a free loopback port, and the program's MediaServiceUrl setting is pointed at
''' it. An account is stored in the registry in the form the program reads back. The order matters:
''' files are served and the account stored before StartService, and the window is opened last. The
''' tests cover a single-type search (also from the Lite folder), "- All Online -" fetching every
''' type it finds, and refusals when there is no account, a wrong password, or the bandwidth is
''' exceeded.
''' </summary>
Public Class OnlineMediaTests
    Private Const TwoGames As String = "<GameList>" &
        "<Game><RomName>TZ</RomName><GameName>Twilight Zone (Bally 1993)</GameName></Game>" &
        "<Game><RomName>AFM</RomName><GameName>Attack from Mars (Bally 1995)</GameName></Game></GameList>"
    Private Const Desc As String = "Twilight Zone (Bally 1993)"

    ''' <summary>The account as the settings program stores it: the password encrypted for SYC (the key placeholder cut to DES's 8 bytes).</summary>
    Private Sub StoreAccount(ByVal User As String, ByVal Password As String)
        ' The same 8 ASCII bytes serve as both the DES key and the IV; DES takes exactly an 8-byte
        ' key.
        Dim KeyBytes() As Byte = Text.Encoding.ASCII.GetBytes("YOUR_ENC")
        Dim Plain() As Byte = Text.Encoding.UTF8.GetBytes(Password)
        Using K As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\PinballX")
            K.SetValue("U", User)
            ' The whole UTF-8 password is encrypted in one TransformFinalBlock call, using the
            ' provider's default CBC mode and PKCS7 padding. It is stored as Base64 under "pass",
            ' next to the user name under "U".
            K.SetValue("pass", Convert.ToBase64String(New DESCryptoServiceProvider().CreateEncryptor(KeyBytes, KeyBytes).TransformFinalBlock(Plain, 0, Plain.Length)))
        End Using
    End Sub

    ''' <summary>The stand-in service on a free loopback port, with the program's setting pointed at it.</summary>
    Private Sub StartService(Optional ByVal BandwidthExceeded As Boolean = False)
        ' Binding port 0 lets the operating system choose a free port. The listener is stopped
        ' again so that Serve can bind that number itself.
        Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
        Probe.Stop()
        ' The service accepts only player/secret. StoreAccount("player", "wrong") is therefore
        ' refused, while the matching account lists the files.
        MediaServer.MediaService.Serve(Port, Root() & "/service", "player", "secret", BandwidthExceeded)
        ' Every call repoints the setting, so a second StartService with another port replaces the
        ' first URL.
        Game_Manager.My.MySettings.Default("MediaServiceUrl") = "http://127.0.0.1:" & Port & "/"
    End Sub

    ''' <summary>
    ''' Returns the written text so the asserts can compare it with what was downloaded.
    ''' </summary>
    Private Function Served(ByVal RelativePath As String, ByVal Text As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(Root() & "/service/" & RelativePath))
        File.WriteAllText(Root() & "/service/" & RelativePath, Text)
        Return Text
    End Function

    Private Function OnlineWindow(Optional ByVal OnlineMode As Boolean = True) As Form1
        MakeAppFolder("Visual Pinball/Visual Pinball.xml", TwoGames)
        ' Without the [GameListManager] OnlineMode=true entry, tests can watch the program switch
        ' online mode on itself or refuse to.
        If OnlineMode Then File.AppendAllText(Root() & "\Config\PinballX.ini", "[GameListManager]" & vbCrLf & "OnlineMode=true" & vbCrLf)
        Return OpenMainWindow()
    End Function

    <Fact>
    Public Sub OneFileIsSearchedAndDownloaded()
        If RanInAppFolder(Me) Then Return
        StoreAccount("player", "secret")
        Using Wheel As New Bitmap(84, 42)
            Directory.CreateDirectory(Root() & "/service/Visual Pinball/Wheel Images")
            ' A real PNG is served here, so the downloaded wheel can be checked for the
            ' 20-pixel-wide preview.
            Wheel.Save(Root() & "/service/Visual Pinball/Wheel Images/Twilight Zone.png", Imaging.ImageFormat.Png)
        End Using
        ' Files of both Twilight Zone names are listed and the Attack from Mars file is not. The
        ' list is expected with the description's file first.
        Served("Visual Pinball/Wheel Images/Twilight Zone (Bally 1993).png", "other")
        Served("Visual Pinball/Wheel Images/Attack from Mars.png", "other")
        StartService()
        Dim Window As Form1 = OnlineWindow()
        Dim Row As UserControl1 = Rows(Window)(0)
        Row.DropImport.SelectedItem = "Wheel"
        Dim Offered As New List(Of String)
        PickInList("Twilight Zone.png", Offered)
        Row.cmdImport.PerformClick()
        Assert.Equal({Desc & ".png", "Twilight Zone.png"}, Offered)
        Dim Saved As String = Root() & "/MEDIA/Visual Pinball/Wheel Images/" & Desc & ".png"
        ' The file is saved under the description, not under the served name, with its bytes
        ' unchanged.
        Assert.Equal(File.ReadAllBytes(Root() & "/service/Visual Pinball/Wheel Images/Twilight Zone.png"), File.ReadAllBytes(Saved))
        Assert.Equal(20, Row.PictureBox1.Image.Width)

        ' With Lite media the Lite folder is searched, and the file still lands in Wheel Images.
        Registry.CurrentUser.CreateSubKey("Software\PinballX").SetValue("lite", 1)
        Served("Visual Pinball/Wheel Images Lite/Twilight Zone.png", "lite wheel")
        PickInList("Twilight Zone.png")
        Answer("OK")
        Row.cmdImport.PerformClick()
        Assert.Equal("lite wheel", File.ReadAllText(Saved))
    End Sub

    <Fact>
    Public Sub AllOnlineDownloadsEveryTypeFound()
        If RanInAppFolder(Me) Then Return
        StoreAccount("player", "secret")
        Dim Wheel As String = Served("Visual Pinball/Wheel Images/Twilight Zone.png", "wheel")
        Dim Playfield As String = Served("Visual Pinball/Table Videos/Twilight Zone.mp4", "playfield")
        Dim Backglass As String = Served("Visual Pinball/Backglass Images/Twilight Zone.png", "backglass")
        ' Instruction cards and flyers are served from top-level folders shared by all systems,
        ' not from under Visual Pinball. Each must land in the matching MEDIA folder.
        Dim Card As String = Served("INSTRUCTION CARDS/Twilight Zone.png", "card")
        Dim Card1 As String = Served("INSTRUCTION CARDS/Twilight Zone 1.png", "card 1")
        Dim Front As String = Served("FLYER IMAGES/FRONT/Twilight Zone.jpg", "front")
        Dim Inside As String = Served("FLYER IMAGES/INSIDE1/Twilight Zone.jpg", "inside")
        Dim Back As String = Served("FLYER IMAGES/BACK/Twilight Zone.jpg", "back")
        ' A file for the other game is served so the test would catch it being taken for this row.
        Served("Visual Pinball/Wheel Images/Attack from Mars.png", "other")
        StartService()
        ' Online mode is switched on by "- All Online -" itself when an account is stored.
        Dim Window As Form1 = OnlineWindow(OnlineMode:=False)
        Dim Row As UserControl1 = Rows(Window)(0)
        Row.DropImport.SelectedItem = "- All Online -"
        Row.cmdImport.PerformClick()
        Dim M As String = Root() & "/MEDIA/"
        Assert.Equal(Wheel, File.ReadAllText(M & "Visual Pinball/Wheel Images/" & Desc & ".png"))
        Assert.Equal(Playfield, File.ReadAllText(M & "Visual Pinball/Table Videos/" & Desc & ".mp4"))
        Assert.Equal(Backglass, File.ReadAllText(M & "Visual Pinball/Backglass Images/" & Desc & ".png"))
        Assert.Equal(Card, File.ReadAllText(M & "INSTRUCTION CARDS/" & Desc & ".png"))
        Assert.Equal(Card1, File.ReadAllText(M & "INSTRUCTION CARDS/" & Desc & " 1.png"))
        Assert.Equal(Front, File.ReadAllText(M & "FLYER IMAGES/FRONT/" & Desc & ".jpg"))
        Assert.Equal(Inside, File.ReadAllText(M & "FLYER IMAGES/INSIDE1/" & Desc & ".jpg"))
        Assert.Equal(Back, File.ReadAllText(M & "FLYER IMAGES/BACK/" & Desc & ".jpg"))
        ' Nothing is served for Table Audio, so no folder is created for it.
        Assert.False(Directory.Exists(M & "Visual Pinball/Table Audio"))
        Assert.True(EnableOnlineMode)
        ' The switch is kept both in EnableOnlineMode and in PinballX.ini.
        Assert.Equal("true", New inireadernet(Root() & "\Config\PinballX.ini").ReadString("GameListManager", "OnlineMode", ""))
    End Sub

    <Fact>
    Public Sub NothingComesWithoutAValidAccountOrBandwidth()
        If RanInAppFolder(Me) Then Return
        Served("Visual Pinball/Wheel Images/Twilight Zone.png", "wheel")
        StartService()
        Dim Window As Form1 = OnlineWindow(OnlineMode:=False)
        Dim Row As UserControl1 = Rows(Window)(0)
        Dim Wheel As String = Root() & "/MEDIA/Visual Pinball/Wheel Images/" & Desc & ".png"

        ' No account stored: "- All Online -" asks for one and stays off.
        Dim Asked = Answer("OK")
        Row.cmdImport.PerformClick()
        Assert.Equal(1, Asked.Value)
        Assert.False(EnableOnlineMode)

        ' A wrong password: the service lists nothing.
        StoreAccount("player", "wrong")
        ' Online mode is set directly, so this step reaches the service instead of stopping at the
        ' account prompt.
        EnableOnlineMode = True
        Row.DropImport.SelectedItem = "Wheel"
        Dim Offered As New List(Of String)
        ' The handler records whatever the list window offers and then presses Button2.
        WhenOpen("Form2", Sub(F)
                              Offered.AddRange(CType(F, Form2).ListBox1.Items.Cast(Of String)())
                              CType(F, Form2).Button2.PerformClick()
                          End Sub)
        Row.cmdImport.PerformClick()
        Assert.Empty(Offered)
        Assert.False(File.Exists(Wheel))

        ' The day's download limit is reached: the service says so, nothing is listed or downloaded.
        StoreAccount("player", "secret")
        ' A second service is started with the flag set, and the setting is repointed to its new
        ' port.
        StartService(BandwidthExceeded:=True)
        Asked = Answer("No")
        Row.cmdImport.PerformClick()
        Assert.Equal(1, Asked.Value)
        ' The refusal is kept in the BandWidthExceeded flag, and no wheel file is written.
        Assert.True(BandWidthExceeded)
        Assert.False(File.Exists(Wheel))
    End Sub
End Class
