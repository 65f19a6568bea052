Imports System.IO
Imports CydaLor

Public Class Config

    Private pbx As New CydaLor.PinballX
    Private xml As New XML

    Private Sub Button_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Exit.Click
        Me.Close()
    End Sub

    Private Sub Config_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "QuickLaunch for PinballX (1.0.4)"
        Me.Picture_Logo.Cursor = Cursors.Hand ' Make the Logo Clickable!
        ' The settings must be loaded before the emulator list is built. Selecting the first
        ' emulator fires the selection handlers, and those read from xml.
        Initialize_XML() ' Load our settings file...
        ' This blanks the labels before the list is built. If it ran later, it would wipe the
        ' details that the first selection has just filled in.
        Initialize_Form()
        Build_Emu_ComboBox() ' Build the 'Select Emulator' drop down...
    End Sub

    Private Sub Initialize_XML()
        Dim XML_Path As String
        Dim Directory_Path As String

        ' The settings live in <Plugin_Path>\QuickLaunch\Settings.xml. The folder is created first
        ' so that Load has a directory to work in.
        XML_Path = Path.Combine(CydaLor.PinballX.Paths.Plugin_Path, "QuickLaunch\Settings.xml")
        Directory_Path = Path.GetDirectoryName(XML_Path)

        If Directory.Exists(Directory_Path) = False Then
            Directory.CreateDirectory(Directory_Path)
        End If

        xml.Load(XML_Path)

    End Sub

    Private Sub Initialize_Form()

        Me.Label_Launch_Type.Text = ""
        Me.Label_Process_Args.Text = ""
        Me.Label_Process_Location.Text = ""
        Me.Label_Status_Header.Text = ""
        Me.Label_Status_Info.Text = ""

    End Sub

    Private Sub Reset_Data()

        Me.Label_Launch_Type.Text = ""
        Me.Label_Process_Args.Text = ""
        Me.Label_Process_Location.Text = ""
        Me.Label_Status_Header.Text = ""
        Me.Label_Status_Info.Text = ""

    End Sub

    Private Sub Build_Emu_ComboBox()
        ' Initialzation Section: Init selection index, clear any previous data lists...

        Dim Name As String

        Me.Combo_Emu_Select.Items.Clear() ' Erase previous data from the drop down...

        ' Visual Pinball & Future Pinball are always defined, so we can hard code thier build functions!

        Me.Combo_Emu_Select.Items.Add("Visual Pinball")
        Me.Combo_Emu_Select.Items.Add("Future Pinball")

        Dim ini As New IniFile

        ini.Load(CydaLor.PinballX.Paths.INI_File_Path, False)
        ' Scans the System_1 to System_255 sections of the front end INI, so only 255 extra
        ' emulators are read. Sections with no Name are skipped.
        For i As Integer = 1 To 255
            Name = ini.GetKeyValue("System_" + i.ToString, "Name")
            If Name <> String.Empty Then
                Me.Combo_Emu_Select.Items.Add(Name)
            End If
        Next

        ' Sorting reorders the list, so index 0 is the alphabetically first emulator. The indexes
        ' saved by the button handlers refer to this sorted order. That order is the same after a
        ' rebuild as long as the INI has not changed.
        Me.Combo_Emu_Select.Sorted = True

        ' OK, our name collection is finished - so lets show the user our emulator list!

        If (Me.Combo_Emu_Select.Items.Count >= 0) Then Me.Combo_Emu_Select.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Reset_Data runs first so the status bar does not keep the last run of the previously
    ''' selected emulator.
    ''' </summary>
    Private Sub Combo_Emu_Select_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Emu_Select.SelectedIndexChanged
        ' First, lets start up with a clean slate...
        Reset_Data()

        ' Next, initialize our list...
        Dim Current_Switches As ArrayList ' <- Our list of emulator processes (Switches).
        Dim X_Process As String ' <- A single emulator process (switch) which we will pass to the Process Name combo box.
        Dim Emu_Index As Integer ' <- Holds the current emulator index value (used to re-select emulator after user changes while the edit window is open.
        Dim Emu_Name As String ' <- Holds the user selected emulator name.

        Me.Combo_Process_Name.Items.Clear() ' Erase previous data from the drop down...

        ' Neat! We can also fetch the selected index and contents
        ' of our emulator drop down with the ComboBox object.

        Emu_Index = Me.Combo_Emu_Select.SelectedIndex()
        Emu_Name = Me.Combo_Emu_Select.SelectedItem.ToString()

        ' Okay, lets fetch the switches for the selected emulator, and build our drop down...

        Current_Switches = xml.Compile_Switches(Emu_Name)

        If Current_Switches IsNot Nothing Then
            For Each X_Process In Current_Switches
                Me.Combo_Process_Name.Items.Add(X_Process)
            Next
        End If

        ' Make our previous data disappear to make way the new data...

        If (Me.Combo_Process_Name.Items.Count > 0) Then
            ' Setting the index fires the process selection handler, which fills in the path,
            ' arguments, launch type and last run.
            Me.Combo_Process_Name.SelectedIndex = 0
            Me.Combo_Process_Name.Enabled = True
            Me.Button_Edit_Process.Enabled = True
            Me.Button_Remove_Process.Enabled = True
        Else
            ' With no entries, Edit and Remove stay disabled because both read the selected
            ' process name. Add stays enabled.
            Me.Combo_Process_Name.Enabled = False
            Me.Button_Edit_Process.Enabled = False
            Me.Button_Remove_Process.Enabled = False
        End If

    End Sub

    Private Sub Combo_Process_Name_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Process_Name.SelectedIndexChanged
        ' Check for existing info and display if found...
        Dim Emu_Name As String ' <- Holds the user selected emulator name.
        Dim Emu_Index As Integer ' <- Holds the current emulator index value (used to re-select emulator after user changes while the edit window is open.
        Dim Process_Name As String ' <- Holds the user selected process name.

        ' Neat! We can also fetch the selected index and contents
        ' of our emulator drop down with the ComboBox object.

        Emu_Index = Me.Combo_Emu_Select.SelectedIndex()
        Emu_Name = Me.Combo_Emu_Select.SelectedItem.ToString()

        ' Okay, lets fetch the info for the selected process, and display for the user...

        Dim Launch_Type As Integer
        Dim Last_Run As String

        Process_Name = Me.Combo_Process_Name.SelectedItem.ToString()

        ' Now we can fetch our data from the XML file and write it
        ' out to the user info box...

        Me.Label_Process_Location.Text = xml.Read_Path(Emu_Name, Process_Name)
        Me.Label_Process_Args.Text = xml.Read_Command(Emu_Name, Process_Name)

        ' For the Launch Type, we will use a 'select/case' as it offers much better
        ' flexibility, readability, and maintainability (depending on use).

        Launch_Type = xml.Read_Type(Emu_Name, Process_Name)

        ' Stored launch types are 0 for before, 1 for after and 2 for alongside. Any other value
        ' shows as Unspecified.
        Select Case (Launch_Type)
            Case 0
                Me.Label_Launch_Type.Text = "Launch Before"
            Case 1
                Me.Label_Launch_Type.Text = "Launch After"
            Case 2
                Me.Label_Launch_Type.Text = "Also Launch"
            Case Else
                Me.Label_Launch_Type.Text = "Unspecified"
        End Select

        Last_Run = xml.Read_Last_Run(Emu_Name, Process_Name)
        ' The status labels show the last run when one is recorded. Otherwise they are blanked,
        ' so they do not keep the previously selected process's last run.
        If Last_Run <> vbNullString Then
            Me.Label_Status_Header.Text = "LAST RUN:"
            Me.Label_Status_Info.Text = Last_Run
        Else
            Me.Label_Status_Header.Text = ""
            Me.Label_Status_Info.Text = ""
        End If

    End Sub

    Private Sub Button_Add_Process_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Add_Process.Click
        ' Display Add New Process dialog...
        Dim AddNew As AddCommand
        Dim Emu_Name As String
        Dim Emu_Index As Integer
        Emu_Index = Me.Combo_Emu_Select.SelectedIndex()
        Emu_Name = Me.Combo_Emu_Select.SelectedItem.ToString()

        AddNew = New AddCommand(Emu_Name, "Add A New Process...")

        Dim Result As DialogResult = AddNew.ShowDialog()
        AddNew.Dispose()

        ' Cancel leaves the settings file untouched. On OK the file is saved and the lists are
        ' rebuilt.
        If Result = DialogResult.OK Then
            ' Copy config values back to program variables and save to XML file...
            xml.Save()
            Build_Emu_ComboBox() ' Rebuild the main menu 'Select Emulator' drop down...
            ' The rebuild selects index 0, so the saved index puts back the user's emulator.
            ' Setting it fires the emulator handler, which reloads that emulator's process list
            ' with the change.
            Me.Combo_Emu_Select.SelectedIndex = Emu_Index
        End If

    End Sub

    Private Sub Button_Edit_Process_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Edit_Process.Click
        Dim AddNew As AddCommand
        Dim Result As DialogResult
        Dim Process_Name, Emu_Name As String
        Dim Emu_Index As Integer

        ' First, lets fetch the selected index and contents
        ' of our emulator drop down with the ComboBox object.

        Emu_Index = Me.Combo_Emu_Select.SelectedIndex()
        Process_Name = Me.Combo_Process_Name.SelectedItem.ToString()
        Emu_Name = Me.Combo_Emu_Select.SelectedItem.ToString()

        AddNew = New AddCommand(Emu_Name, Process_Name, "Edit Existing Process...")
        Result = AddNew.ShowDialog()
        AddNew.Dispose()

        If Result = DialogResult.OK Then
            ' Copy config values back to program variables and save to XML file...
            xml.Save()
            Build_Emu_ComboBox() ' Rebuild the main menu 'Select Emulator' drop down...
            Me.Combo_Emu_Select.SelectedIndex = Emu_Index
        End If

    End Sub

    Private Sub Button_Remove_Process_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Remove_Process.Click
        Dim Process_Name, Emu_Name As String
        Dim Emu_Index As Integer
        Dim Result As MsgBoxResult

        ' First, lets fetch the selected index and contents
        ' of our emulator drop down with the ComboBox object.

        Emu_Index = Me.Combo_Emu_Select.SelectedIndex()
        Process_Name = Me.Combo_Process_Name.SelectedItem.ToString()
        Emu_Name = Me.Combo_Emu_Select.SelectedItem.ToString()

        ' Only Ok removes the entry. Cancel or closing the box leaves it in place.
        Result = MsgBox("You are about to remove the following process:" & Environment.NewLine & Process_Name & Environment.NewLine & "Are you sure you want to continue?", MsgBoxStyle.OkCancel, "REMOVE PROCESS")

        If Result = MsgBoxResult.Ok Then
            ' Copy config values back to program variables and save to XML file...
            xml.Remove_Switch(Emu_Name, Process_Name)
            xml.Save()
            Build_Emu_ComboBox() ' Rebuild the main menu 'Select Emulator' drop down...
            Me.Combo_Emu_Select.SelectedIndex = Emu_Index
        End If
    End Sub

    Private Sub Picture_Logo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Picture_Logo.Click
        ' Passing an address to Process.Start opens it in the default browser.
        System.Diagnostics.Process.Start("http://www.pinball-tools.example")
    End Sub
End Class
