' Runs a Windows Forms settings dialog for an Xpadder plugin, linking Xpadder profile files to
' pinball systems. On load it sets the INI, log and XML paths, loads stored settings, checks for a
' saved Xpadder executable path and fills the system list. Picking a system fills four profile
' slots, browse buttons store new profile paths and edit buttons open a stored profile. The shared
' xml object holds every change in memory until the form closes and saves it.
Imports CydaLor

Public Class Config

#Region "Declarations"

  ''' <summary>
  ''' One instance of each helper serves the whole form, so the profile and executable writes from
  ''' the handlers all build up in the same xml object that FormClosed saves.
  ''' </summary>
  Dim log As New Logger
  Dim xml As New XML
  Dim xpadder As New Xpadder

#End Region

#Region "Configuration EXE"

  ''' <summary>
  ''' A cancelled dialog leaves the path, the profile group state and the stored setting unchanged.
  ''' </summary>
  Private Sub Button_Browse_EXE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse_EXE.Click
    If Browse_EXE.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Text_Xpadder_EXE.Text = Browse_EXE.FileName
      Group_Profiles.Enabled = True
      xml.Write_EXE(Browse_EXE.FileName)
    End If
  End Sub

#End Region

#Region "Main"

  ''' <summary>
  ''' Order matters here: Initialize_Plugin must set the Settings paths and load the XML before the
  ''' executable check and the INI read use them.
  ''' </summary>
  Private Sub Config_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Picture_Logo.Cursor = Cursors.Hand
    ' The version shown here must match the one passed to log.Initialize.
    Me.Text = "Xpadder Plugin (PinballX Edition) - 1.0.1"
    Initialize_Plugin()
    Check_For_Xpadder()
    Build_Systems_ComboBox()
    log.Log_Data("Plugin configuration was loaded successfully!")
  End Sub

  Private Sub Button_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Exit.Click
    Me.Close()
  End Sub

  Private Sub Config_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
    ' Every way of closing the window saves, EXIT and the title-bar close alike.
    xml.Save()
  End Sub

  ''' <summary>
  ''' Every file path sits under the host application's startup folder.
  ''' </summary>
  Private Sub Initialize_Plugin()
    Settings.INI_File = System.IO.Path.Combine(Application.StartupPath, "Config\PinballX.ini")
    Settings.Log_File = System.IO.Path.Combine(Application.StartupPath, "Plugins\Xpadder\xpadder.log")
    Settings.Xml_File = System.IO.Path.Combine(Application.StartupPath, "Plugins\Xpadder\settings.xml")
    Dim path As String = System.IO.Path.GetDirectoryName(Settings.Log_File)
    ' The log and settings file share this folder, so creating it here also lets the later save
    ' write settings.xml.
    If Not System.IO.Directory.Exists(path) Then System.IO.Directory.CreateDirectory(path)
    log.Initialize("Xpadder Plugin", "1.0.1", Settings.Log_File, False)
    xml.Load(Settings.Xml_File)
    log.Log_Data("Plugin initialized OK!")
  End Sub

  Private Sub Check_For_Xpadder()
    log.Log_Data("Looking for Xpadder.exe...")
    Dim path As String = xml.Read_EXE_Path()
    ' In Visual Basic, comparing a string with Nothing treats Nothing as an empty string, so an
    ' empty stored path also disables the profile group.
    If path <> Nothing Then
      Text_Xpadder_EXE.Text = path
      Group_Profiles.Enabled = True
      log.Log_Data("XpadderPath=" & path)
    Else
      Group_Profiles.Enabled = False
      log.Log_Data("Could not locate Xpadder.exe!")
    End If
  End Sub

  ''' <summary>
  ''' The three built-in entries are always added, and system names from the INI are added after
  ''' them.
  ''' </summary>
  Private Sub Build_Systems_ComboBox()
    log.Log_Data("Getting installed systems...")
    Combo_Emulator.Items.Clear()
    Combo_Emulator.Items.Add("PinballX Interface")
    Combo_Emulator.Items.Add("Visual Pinball")
    Combo_Emulator.Items.Add("Future Pinball")
    Dim ini As New IniFile
    ini.Load(Settings.INI_File, False)
    ' Each section System_1 through System_255 is checked. A missing or empty Name is skipped, so
    ' gaps in the numbering are fine.
    For i = 1 To 255
      Dim detail As String = ini.GetKeyValue("System_" & i.ToString(), "Name")
      If detail <> String.Empty Then Combo_Emulator.Items.Add(detail)
    Next
    ' Sorting mixes the built-in entries with the INI names alphabetically, so index 0 is not
    ' always "PinballX Interface".
    Combo_Emulator.Sorted = True
    ' The count is at least three here. Setting the index from -1 to 0 raises
    ' SelectedIndexChanged, which fills the profile boxes during load.
    If Combo_Emulator.Items.Count > 0 Then Combo_Emulator.SelectedIndex = 0
    log.Log_Data("System reading completed!")
  End Sub

#End Region

#Region "Profiles Management"

  ''' <summary>
  ''' Slots 1 to 4 are filled the same way. A stored path of "C:\pads\vp.xpadderprofile" shows as
  ''' "vp.xpadderprofile", while the full path stays in the XML, and a missing or empty path clears
  ''' the box.
  ''' </summary>
  Private Sub Combo_Emulator_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_Emulator.SelectedIndexChanged
    Dim SystemName As String = Combo_Emulator.SelectedItem.ToString()
    Dim path As String = xml.Read_Profile(SystemName, 1)
    If path <> Nothing Then
      Text_P1.Text = System.IO.Path.GetFileName(path)
    Else
      Text_P1.Text = ""
    End If

    path = xml.Read_Profile(SystemName, 2)
    If path <> Nothing Then
      Text_P2.Text = System.IO.Path.GetFileName(path)
    Else
      Text_P2.Text = ""
    End If

    path = xml.Read_Profile(SystemName, 3)
    If path <> Nothing Then
      Text_P3.Text = System.IO.Path.GetFileName(path)
    Else
      Text_P3.Text = ""
    End If

    path = xml.Read_Profile(SystemName, 4)
    If path <> Nothing Then
      Text_P4.Text = System.IO.Path.GetFileName(path)
    Else
      Text_P4.Text = ""
    End If
    Build_Table_Profiles(SystemName)
  End Sub

  Private Sub Build_Table_Profiles(ByVal System_Name As String)
  End Sub

  ''' <summary>
  ''' The system name is read before the dialog opens, so the path is stored under the system that
  ''' was selected when the button was clicked. The same holds for slots 2 to 4.
  ''' </summary>
  Private Sub Button_Browse_P1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse_P1.Click
    Dim SystemName As String = Combo_Emulator.SelectedItem.ToString()
    If Browse_Profile.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Text_P1.Text = System.IO.Path.GetFileName(Browse_Profile.FileName)
      xml.Write_Profile(SystemName, 1, Browse_Profile.FileName)
    End If
  End Sub

  Private Sub Button_Browse_P2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse_P2.Click
    Dim SystemName As String = Combo_Emulator.SelectedItem.ToString()
    If Browse_Profile.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Text_P2.Text = System.IO.Path.GetFileName(Browse_Profile.FileName)
      xml.Write_Profile(SystemName, 2, Browse_Profile.FileName)
    End If
  End Sub

  Private Sub Button_Browse_P3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse_P3.Click
    Dim SystemName As String = Combo_Emulator.SelectedItem.ToString()
    If Browse_Profile.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Text_P3.Text = System.IO.Path.GetFileName(Browse_Profile.FileName)
      xml.Write_Profile(SystemName, 3, Browse_Profile.FileName)
    End If
  End Sub

  Private Sub Button_Browse_P4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse_P4.Click
    Dim SystemName As String = Combo_Emulator.SelectedItem.ToString()
    If Browse_Profile.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Text_P4.Text = System.IO.Path.GetFileName(Browse_Profile.FileName)
      xml.Write_Profile(SystemName, 4, Browse_Profile.FileName)
    End If
  End Sub

  Private Sub Button_Remove_Profile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Remove_Profile.Click
    'Check for system name
    Dim system_name As String = Combo_Emulator.SelectedItem.ToString()
    'If the profiles were removed, refresh the profile boxes of the system...
    If xml.Remove_Profiles(system_name) Then Combo_Emulator_Changed(sender, e)
  End Sub

  ''' <summary>
  ''' A blank box means no profile is stored for this slot, so the editor opens only when the slot
  ''' shows a file name. The slot number passed matches the box checked.
  ''' </summary>
  Private Sub Button_Edit_P1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Edit_P1.Click
    Dim System_Name As String = Combo_Emulator.SelectedItem.ToString()
    If Text_P1.Text <> "" Then xpadder.Launch_Editor(System_Name, 1)
  End Sub

  Private Sub Button_Edit_P2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Edit_P2.Click
    Dim System_Name As String = Combo_Emulator.SelectedItem.ToString()
    If Text_P2.Text <> "" Then xpadder.Launch_Editor(System_Name, 2)
  End Sub

  Private Sub Button_Edit_P3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Edit_P3.Click
    Dim System_Name As String = Combo_Emulator.SelectedItem.ToString()
    If Text_P3.Text <> "" Then xpadder.Launch_Editor(System_Name, 3)
  End Sub

  Private Sub Button_Edit_P4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Edit_P4.Click
    Dim System_Name As String = Combo_Emulator.SelectedItem.ToString()
    If Text_P4.Text <> "" Then xpadder.Launch_Editor(System_Name, 4)
  End Sub

#End Region

End Class
