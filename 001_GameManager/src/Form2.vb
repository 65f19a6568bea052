''' <summary>
''' A modal picker dialog: a caller runs one of the loadform overloads to fill a single list box for
''' one mode (online media search, game description, PinMAME ROM, flyer, instruction card, system,
''' or table file), shows the form, and reads the choice from Module1.SelecteFile after it closes.
''' OK and double-click store either the selected text or, in description mode, the selected index.
''' Cancel stores an empty string, and the ROM-only clear button also sets Module1.ClearFile. The
''' _ForDescription field carries the mode from loadform to the click handlers, and a static
''' variable inside loadform remembers the last table folder listed.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' Set by loadform. When True, the handlers report the list index instead of the item text,
    ''' because description entries are built strings that map back to IPDBList only by position.
    ''' </summary>
    Private _ForDescription As Boolean

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' An empty SelecteFile tells the caller that nothing was chosen.
        Module1.SelecteFile = ""
        Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The index matches IPDBList order because loadform adds the description entries in that
        ' same order.
        If _ForDescription Then
            Try
                Module1.SelecteFile = ListBox1.SelectedIndex.ToString
            Catch ex As Exception

            End Try

        Else
            ' With no selection, SelectedIndex is -1 and Items(-1) throws. The catch leaves
            ' SelecteFile at the empty value set by loadform, and the form still closes.
            Try
                Module1.SelecteFile = ListBox1.Items(ListBox1.SelectedIndex).ToString
            Catch ex As Exception

            End Try
        End If

        Close()

    End Sub


    Private Sub Form2_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

    End Sub

    ''' <summary>
    ''' Opens the dialog in new-list mode only, with every other flag False.
    ''' </summary>
    Public Function loadform(ByVal ForNewList As Boolean) As Boolean
        Return loadform(ForNewList, False, False, False, False)
    End Function

    ''' <summary>
    ''' Same as the full overload, with online mode and auto-pick off.
    ''' </summary>
    Public Function loadform(ByVal ForNewList As Boolean, ByVal ForFlyer As Boolean, ByVal ForInstructions As Boolean, ByVal ForDescription As Boolean, ByVal ForROM As Boolean) As Boolean
        Return loadform(ForNewList, ForFlyer, ForInstructions, ForDescription, ForROM, False, False)
    End Function

    ''' <summary>
    ''' The flags are tested in a fixed priority: ForOnline, ForDescription, ForROM, ForFlyer,
    ''' ForInstructions, ForNewList, then table files. Only the first true flag takes effect. The
    ''' function returns False only when the server reports exceeded bandwidth; every other path
    ''' returns True. With Auto, online mode stores the first accepted result and returns without
    ''' user input.
    ''' </summary>
    Public Function loadform(ByVal ForNewList As Boolean, ByVal ForFlyer As Boolean, ByVal ForInstructions As Boolean, ByVal ForDescription As Boolean, ByVal ForROM As Boolean, ByVal ForOnline As Boolean, ByVal Auto As Boolean) As Boolean
        ' Keeps the last table folder listed by this form between calls. Every non-table mode
        ' resets it to "" so that a later table-file call lists again.
        Static lastListedFolder As String

        If ForROM Then
            Button3.Visible = True
        Else
            Button3.Visible = False
        End If
        Module1.ClearFile = False 'Setting to false here, causes it to default to false everytime it's called. 

        _ForDescription = ForDescription
        ' Cleared up front so that any early return leaves no stale choice from an earlier use.
        Module1.SelecteFile = ""

        Dim filelist() As String = Nothing
        Dim IniSection As String = ""
        Dim tried As Boolean = False

        If ForOnline Then


' Jump target for the retry that switches from a " lite" folder to images. The retry reads the
' credentials again, clears the list and repeats the description search.
ImagesTried:
            Dim OnlineUsername As String = Module1.Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "U", "").ToString

            Dim PS As SYC = New SYC
            PS.SymmProv(SYC.SymmProvEnum.DES)
            Dim PW As String = ""
            Try
                ' The stored password value is split on a separator, and only its first piece is
                ' DES-decrypted. If reading or decryption throws, the method returns True before
                ' the list is touched, so the old list contents remain.
                PW = PS.DESDecrypt(Split(Module1.Reg.GetValueString(CRegistry.RootKey.HKEY_CURRENT_USER, "Software\PinballX", "pass", "").ToString, "|||EE")(0), "YOUR_ENCRYPTION_KEY")
            Catch ex As Exception
                Return True
            End Try

            Me.Text = "Select Online File"

            lastListedFolder = ""
            ListBox1.Items.Clear()
            Dim msgrec As String = ""

            System.Threading.Thread.Sleep(50)
            Dim Found As Boolean = False


            ' The search is posted as a form-encoded body. Each field is URL-encoded so that
            ' spaces or ampersands in names cannot split the fields.
            GlobalWC.Headers("Content-Type") = "application/x-www-form-urlencoded"


            Dim DataString As String = "user=" & System.Web.HttpUtility.UrlEncode(OnlineUsername)
            DataString = DataString & "&password=" & System.Web.HttpUtility.UrlEncode(PW)
            DataString = DataString & "&folder=" & System.Web.HttpUtility.UrlEncode(LastOnlineFolder)
            DataString = DataString & "&extensions=" & System.Web.HttpUtility.UrlEncode(OnlineExtensions)
            DataString = DataString & "&search=" & System.Web.HttpUtility.UrlEncode(SelectedGameDescription)

            Dim Failed As Boolean = False

            BandWidthExceeded = False
            ' The first search uses the game description and is skipped when that is empty.
            If SelectedGameDescription <> "" Then
                Try
                    msgrec = GlobalWC.UploadString(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx", DataString)
                Catch ex As Exception
                    ' Failed stops the later fallback. A failed first request ends at the Return
                    ' True below with no name search.
                    Failed = True

                End Try

                ' A case-insensitive substring test on the whole reply detects the bandwidth
                ' limit.
                If InStr(LCase(msgrec), LCase("ERROR: Bandwidth exceeded")) > 0 Then

                    Dim result As Integer = MsgBox("Your download limit has been exceeded for the day." & vbCrLf & vbCrLf & "Please try again tomorrow or sign up for a package." & vbCrLf & vbCrLf & "Do you want to sign up for a package?", MsgBoxStyle.YesNo, "Bandwidth Exceeded")

                    If result = MsgBoxResult.Yes Then
                        Try
                            Process.Start("http://www.vendor.example/forums/store/")
                        Catch
                        End Try
                    End If

                    Try
                        Me.Close()
                    Catch

                    End Try

                    BandWidthExceeded = True

                    ' BandWidthExceeded together with the False return lets the caller tell this
                    ' case apart from a normal close.
                    Return False
                End If


                ' The reply is read line by line. Only lines starting with "RESULT:" count, and
                ' the text after that prefix is the file name.
                For Each x As String In Split(msgrec, vbCrLf)
                    If x.StartsWith("RESULT:") Then
                        ' After the switch to the images folder (tried), .f4v and .mp4 results are
                        ' skipped. Such lines still set Found.
                        If tried = True And (LCase(IO.Path.GetExtension(Split(x, "RESULT:")(1))) = ".f4v" OrElse LCase(IO.Path.GetExtension(Split(x, "RESULT:")(1))) = ".mp4") Then
                        Else

                            ListBox1.Items.Add(Split(x, "RESULT:")(1))

                            ' In Auto mode the first added item becomes the selection at once.
                            If Auto = True Then

                                Module1.SelecteFile = ListBox1.Items(0).ToString
                                Return True
                            End If

                        End If
                        Found = True
                    End If
                Next


            End If

            ' If a game name exists and the description search neither found nor failed, a " lite"
            ' folder is rewritten and retried. Otherwise execution falls through to a name search.
            ' For example, "Videos Lite" lowercases to "videos lite" and becomes "images". The
            ' whole folder value is left in lowercase.
            If SelectedGameName <> "" And Not Found And Not Failed Then


                If InStr(LCase(LastOnlineFolder), " lite") > 0 Then
                    LastOnlineFolder = Replace(LCase(LastOnlineFolder), "videos lite", "images")
                    LastOnlineFolder = Replace(LCase(LastOnlineFolder), " lite", "")
                    tried = True
                    GoTo ImagesTried
                End If


            Else
                Return True
            End If

            ' The second search uses the game name in the folder as it now stands, possibly
            ' rewritten.
            GlobalWC.Headers("Content-Type") = "application/x-www-form-urlencoded"

            DataString = "user=" & System.Web.HttpUtility.UrlEncode(OnlineUsername)
            DataString = DataString & "&password=" & System.Web.HttpUtility.UrlEncode(PW)
            DataString = DataString & "&folder=" & System.Web.HttpUtility.UrlEncode(LastOnlineFolder)
            DataString = DataString & "&extensions=" & System.Web.HttpUtility.UrlEncode(OnlineExtensions)
            DataString = DataString & "&search=" & System.Web.HttpUtility.UrlEncode(SelectedGameName)

            ' Any exception in this request ends the search silently, keeping whatever items were
            ' already added.
            Try
                msgrec = GlobalWC.UploadString(My.Settings.MediaServiceUrl & "Media_Search_PinballX.aspx", DataString)
                If InStr(LCase(msgrec), LCase("ERROR: Bandwidth exceeded")) > 0 Then

                    Dim result As Integer = MsgBox("Your download limit has been exceeded for the day." & vbCrLf & vbCrLf & "Please try again tomorrow or sign up for a package." & vbCrLf & vbCrLf & "Do you want to sign up for a package?", MsgBoxStyle.YesNo, "Bandwidth Exceeded")

                    If result = MsgBoxResult.Yes Then
                        Try
                            Process.Start("http://www.vendor.example/forums/store/")
                        Catch
                        End Try
                    End If

                    Try
                        Me.Close()
                    Catch

                    End Try

                    BandWidthExceeded = True

                    Return False
                End If

                For Each x As String In Split(msgrec, vbCrLf)
                    If x.StartsWith("RESULT:") Then
                        If tried = True And (LCase(IO.Path.GetExtension(Split(x, "RESULT:")(1))) = ".f4v" OrElse LCase(IO.Path.GetExtension(Split(x, "RESULT:")(1))) = ".mp4") Then
                        Else

                            ListBox1.Items.Add(Split(x, "RESULT:")(1))

                            If Auto = True Then

                                Module1.SelecteFile = ListBox1.Items(0).ToString

                                Return True
                            End If
                            Found = True
                        End If

                    End If
                Next

            Catch ex As Exception

            End Try

            Return True

        ElseIf ForDescription Then
            Me.Text = "Select Game"
            lastListedFolder = ""
            ListBox1.Items.Clear()
            ' Sized to IPDBList so that each list index equals its IPDBList index.
            Dim temp(UBound(IPDBList)) As String
            For i As Integer = 0 To UBound(IPDBList)
                ' Each entry is built as "Name (Manufacturer Year)".
                temp(i) = IPDBList(i).Name & " (" & IPDBList(i).Manufacturer & " " & IPDBList(i).Year & ")"


            Next
            ListBox1.Items.AddRange(temp)
            ListBox1.Focus()
            Return True

        ElseIf ForROM Then
            Me.Text = "Select PinMAME ROM"
            lastListedFolder = ""
            ListBox1.Items.Clear()
            ListBox1.Items.AddRange(VPinMAMEList)
            Return True

        ElseIf ForFlyer Then
            Me.Text = "Select Flyer"
            lastListedFolder = ""
            ListBox1.Items.Clear()
            ' Lists the front flyer folder with a .png/.jpg pattern. The names are then reduced to
            ' file names without extensions.
            filelist = GetAllFiles(Application.StartupPath & "\MEDIA\Flyer Images\front", "*.*", "*.png;*.jpg", False, False)

            For i As Integer = 0 To UBound(filelist)
                filelist(i) = IO.Path.GetFileNameWithoutExtension(filelist(i))
            Next

            Array.Sort(filelist)

            ' A fixed buffer of 30001 slots, trimmed to the kept count afterwards.
            Dim realimages(30000) As String

            Dim Keep As Boolean = True
            Dim h As Integer = -1

            For i As Integer = 0 To UBound(filelist)
                Keep = True
                ' A name is dropped when its last space-separated word is numeric. For example,
                ' "Attack 2" is dropped and "Attack" is kept.
                If InStr(filelist(i), " ") > 0 Then

                    If IsNumeric(Split(filelist(i), " ")(UBound(Split(filelist(i), " ")))) Then
                        Keep = False
                    End If
                End If

                If Keep Then
                    h = h + 1
                    realimages(h) = filelist(i)
                End If
            Next

            ' h stays -1 when nothing is kept, so the add is skipped. Trimming first keeps empty
            ' slots out of the list.
            If h >= 0 Then
                ReDim Preserve realimages(h)
                ListBox1.Items.AddRange(realimages)
            End If




            Return True

        ElseIf ForInstructions Then


            Me.Text = "Select Instructions"
            lastListedFolder = ""
            ListBox1.Items.Clear()
            ' Instruction cards use the same numeric-suffix filter, with a .png/.swf pattern.
            filelist = GetAllFiles(Application.StartupPath & "\MEDIA\Instruction Cards", "*.*", "*.png;*.swf", False, False)

            For i As Integer = 0 To UBound(filelist)
                filelist(i) = IO.Path.GetFileNameWithoutExtension(filelist(i))
            Next

            Array.Sort(filelist)

            Dim realimages(30000) As String

            Dim Keep As Boolean = True
            Dim h As Integer = -1

            For i As Integer = 0 To UBound(filelist)
                Keep = True
                If InStr(filelist(i), " ") > 0 Then

                    If IsNumeric(Split(filelist(i), " ")(UBound(Split(filelist(i), " ")))) Then
                        Keep = False
                    End If
                End If

                If Keep Then
                    h = h + 1
                    realimages(h) = filelist(i)
                End If
            Next

            If h >= 0 Then
                ReDim Preserve realimages(h)
                ListBox1.Items.AddRange(realimages)
            End If

            Return True

        ElseIf ForNewList Then
            Me.Text = "Select System"
            lastListedFolder = ""
            ListBox1.Items.Clear()
            ' The two built-in systems always come first. Then System_1 to System_20 are read from
            ' the INI, and each name is listed only if Databases\Name\Name.xml exists.
            ListBox1.Items.Add("Visual Pinball")
            ListBox1.Items.Add("Future Pinball")
            For i As Integer = 1 To 20
                Dim temp As String = INI.ReadString("System_" & i.ToString, "Name", "")
                If temp <> "" Then
                    If IO.File.Exists(Application.StartupPath & "\Databases\" & temp & "\" & temp & ".xml") Then

                        ListBox1.Items.Add(temp)
                    End If

                End If
            Next
            Return True


        Else
            Me.Text = "Select File"
            ' The built-in systems map to INI sections by removing spaces, so "Visual Pinball"
            ' becomes "VisualPinball". Other systems are matched by name across System_1 to
            ' System_20. With no match, IniSection stays "".
            If LCase(LastSysSection) = "visual pinball" Or LCase(LastSysSection) = "future pinball" Then
                IniSection = Replace(LastSysSection, " ", "")
            Else
                For i As Integer = 1 To 20
                    If INI.ReadString("System_" & i.ToString, "Name", "") = LastSysSection Then
                        IniSection = "System_" & i.ToString
                        Exit For
                    End If
                Next
            End If

            Dim dir As String = INI.ReadString(IniSection, "TablePath", "")

            ' If this is the folder listed last time (compared ignoring case), the existing list
            ' is kept unchanged.
            If LCase(dir) = LCase(lastListedFolder) Then
                Return True
            End If
            ListBox1.Items.Clear()
            ' Recorded before the existence check, so a missing folder is also remembered and not
            ' checked again on the next call.
            lastListedFolder = dir

            If SafeDirectoryExists(dir) = False Then
                Return True
            End If

            If filelist Is Nothing Then

                Dim filelistFile() As String = IO.Directory.GetFiles(dir)
                Dim filelistFolder() As String = IO.Directory.GetDirectories(dir)
                ' Sized for every subfolder plus every file. Skipped files leave unused slots,
                ' which are trimmed below.
                filelist = New String(UBound(filelistFolder) + 1 + UBound(filelistFile) + 1) {}
                Dim LastIndex As Integer = -1
                For i As Integer = 0 To UBound(filelistFolder)
                    LastIndex = LastIndex + 1
                    filelist(LastIndex) = IO.Path.GetFileName(filelistFolder(i))
                Next

                For i2 As Integer = 0 To UBound(filelistFile)
                    ' Files with the listed support extensions are skipped. Others are added
                    ' without their extension, so "Table.vpt" and "Table.vpx" both become "Table".
                    Select Case LCase(Replace(IO.Path.GetExtension(filelistFile(i2)), ".", ""))
                        Case "vbs", "txt", "jpg", "jpeg", "bmp", "png", "gif", "pdf", "mp3", "wav", "ttf"

                        Case Else
                            LastIndex = LastIndex + 1
                            filelist(LastIndex) = IO.Path.GetFileNameWithoutExtension(filelistFile(i2))

                    End Select

                Next

                ' Trims to the used count. With nothing added, LastIndex is -1 and the array ends
                ' up empty.
                ReDim Preserve filelist(LastIndex)
                Array.Sort(filelist)
                Dim laste As String = ""
                Dim temp(70000) As String
                Dim Keep As Boolean = True
                Dim h As Integer = -1

                ' After sorting, names equal apart from case sit next to each other, so comparing
                ' each lowercase name with the previous one keeps only the first of each run.
                For i As Integer = 0 To UBound(filelist)
                    Keep = True
                    If laste = LCase(filelist(i)) Then
                        Keep = False
                    End If

                    If Keep Then
                        h = h + 1
                        temp(h) = filelist(i)
                    End If

                    laste = LCase(filelist(i))
                Next
                If h >= 0 Then
                    ReDim Preserve temp(h)
                    ListBox1.Items.AddRange(temp)
                End If

                Return True
            Else
                ListBox1.Items.AddRange(filelist)

            End If


        End If
    End Function

    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        ' Behaves like the OK button, except that with no selection the form stays open.
        If _ForDescription Then
            Try
                Module1.SelecteFile = ListBox1.SelectedIndex.ToString
            Catch ex As Exception
                Exit Sub
            End Try

        Else
            Try
                Module1.SelecteFile = ListBox1.Items(ListBox1.SelectedIndex).ToString
            Catch ex As Exception
                Exit Sub
            End Try
        End If

        Close()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Clear: no file chosen, and ClearFile tells the caller to clear the current ROM value.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Module1.SelecteFile = ""
        Module1.ClearFile = True
        Me.Close()
    End Sub
End Class
