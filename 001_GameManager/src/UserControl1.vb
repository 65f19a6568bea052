''' <summary>
''' UserControl1 is one editable game row whose text boxes, check boxes and drop-downs all report
''' edits through CheckSetChangesMade, which raises the shared ChangesMade flag only when both the
''' game and description fields hold text and otherwise raises ChangesMadeNotComplete. The command
''' buttons do no work of their own: each passes this row to a shared routine for importing,
''' launching, loading ROMs, descriptions or videos. Delete only records the row in shared fields
''' for other code to remove. Because the handlers themselves set flags, CreateCopy preserves
''' ChangesMade around the copy.
''' </summary>
Public Class UserControl1

    ''' <summary>
    ''' Nothing in this class reads or writes these fields, so their values come only from code that
    ''' holds the row instance.
    ''' </summary>
    Public AlternateEXE As String
    Public SendKeysOnStart As String
    Public SendKeysOnExit As String
    Public NewlyAddedItem As Boolean
    Public ShowRom As Boolean = False

    ''' <summary>
    ''' Copying fills C's fields from this row's, and their change handlers set ChangesMade, so the flag is saved
    ''' first and restored afterwards. A copy therefore never counts as an unsaved change by itself.
    ''' </summary>
    Public Sub CreateCopy(ByVal C As UserControl1, ByVal Name As String)
        Dim SavedChangesMade As Boolean = ChangesMade
        MakeUserControl1Copy(C, Me, Name)
        ChangesMade = SavedChangesMade
    End Sub

    Private Sub txtGame_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGame.TextChanged
        CheckSetChangesMade()
    End Sub

    Private Sub txtDesc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged
        CheckSetChangesMade()
    End Sub

    Private Sub txtManu_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtManu.TextChanged
        CheckSetChangesMade()
    End Sub

    Private Sub txtYear_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYear.TextChanged
        CheckSetChangesMade()
    End Sub

    Private Sub DropHideDMD_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckSetChangesMade()
    End Sub

    Private Sub DropHideBackglass_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckSetChangesMade()
    End Sub

    Private Sub txtType_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtType.TextChanged
        CheckSetChangesMade()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' The row does not remove itself here; it is recorded in shared fields for other code to
        ' act on. Deleting a row whose game or description is empty is not counted as an unsaved
        ' change.
        ControlToDelete = Me
        ControlToDeleteName = Me.Name
        If Not txtGame.Text = "" And Not txtDesc.Text = "" Then ChangesMade = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' The dialog hands back its choice through SelecteFile, and an empty value means nothing
        ' was picked, so both fields stay as they were. The description is filled only when blank:
        ' picking "a.vpx" over a description "My Table" leaves "My Table" but sets the game to
        ' "a.vpx".
        Form2.loadform(False)
        Form2.ShowDialog()

        If Not SelecteFile = "" Then
            txtGame.Text = SelecteFile
            If txtDesc.Text = "" Then txtDesc.Text = SelecteFile
        End If

    End Sub

    ''' <summary>
    ''' VB's And evaluates both sides. Each flag is only ever set here, never cleared, so clearing
    ''' the game field after a complete edit sets ChangesMadeNotComplete while leaving ChangesMade
    ''' True.
    ''' </summary>
    Public Sub CheckSetChangesMade()
        If txtDesc.Text <> "" And txtGame.Text <> "" Then
            ChangesMade = True
        Else
            ChangesMadeNotComplete = True
        End If
    End Sub

    Private Sub UserControl1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Assigning index 0 throws if DropImport has no items, so the list must be filled before
        ' the control loads.
        DropImport.SelectedIndex = 0
    End Sub

    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        ImportFile_(Me, False, False)
    End Sub

    Private Sub cmdLaunch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLaunch.Click
        LaunchFile(Me)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        LoadDescriptions_(Me)
    End Sub

    Private Sub DropRating_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropRating.SelectedIndexChanged
        CheckSetChangesMade()
    End Sub

    Private Sub chkHideDMD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideDMD.CheckedChanged
        CheckSetChangesMade()
    End Sub

    Private Sub chkHideBackGlass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideBackGlass.CheckedChanged
        CheckSetChangesMade()
    End Sub

    Private Sub chkEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnabled.CheckedChanged
        CheckSetChangesMade()
    End Sub

    Private Sub cmdROM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdROM.Click
        LoadRom(Me)
    End Sub

    ''' <summary>
    ''' A change to the ROM button's caption counts as an edit, so whatever updates that caption
    ''' passes through the same completeness check as the text fields.
    ''' </summary>
    Private Sub cmdROM_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdROM.TextChanged
        CheckSetChangesMade()
    End Sub

    Private Sub lblMissing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMissing.Click

    End Sub

    Private Sub DropGrid_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DropGrid.SelectedIndexChanged
        CheckSetChangesMade()
    End Sub

    Private Sub UserControl1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    End Sub

    Private Sub UserControl1_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleDestroyed
    End Sub

    Private Sub cmdImportTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportTable.Click
        ' The two Boolean arguments choose the import kind: both False for the table button, the
        ' first True for the B2S button and the second True for the ROM button.
        ImportTableOrB2s(Me, False, False)
    End Sub

    Private Sub cmdImportB2S_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportB2S.Click
        ImportTableOrB2s(Me, True, False)
    End Sub

    Private Sub CmdImpRom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdImpRom.Click
        ImportTableOrB2s(Me, False, True)
    End Sub

    ''' <summary>
    ''' Hiding the topper follows the same completeness rule as every other field, so toggling it on
    ''' a row with no description sets only ChangesMadeNotComplete.
    ''' </summary>
    Private Sub chkHideTopper_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideTopper.CheckedChanged
        CheckSetChangesMade()
    End Sub

    Private Sub cmdVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVideo.Click
        CreateVideos(Me)
    End Sub
End Class
