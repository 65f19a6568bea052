''' <summary>
''' A dialog that shows a CheckedListBox of ports and reads and writes the space-separated port list
''' in the text box passed to its constructor, checking item n-1 for port n and writing the checked
''' item texts back on OK.
''' </summary>
Public Class PortPicker
    Private _Plugin As PinballX.Plugin

    Private _TextBoxRef As TextBox

    Private Sub PortPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Keeps the text box reference so that OK can write its result back. The box is reset so that
    ''' only the ports in the text are checked.
    ''' </summary>
    Public Sub New(ByVal CPlugin As PinballX.Plugin, ByRef TextBoxRef As TextBox)
        _Plugin = CPlugin
        _TextBoxRef = TextBoxRef
        ' This call is required by the designer.
        InitializeComponent()

        Dim intLoop As Integer
        For intLoop = 0 To CheckedListBox1.Items.Count - 1
            CheckedListBox1.SetItemChecked(intLoop, False)
        Next intLoop


        ' Add any initialization after the InitializeComponent() call.
        If _TextBoxRef.Text <> "" Then

            ' Entries are separated by single spaces. The text "3 7" checks items at index 2 and
            ' 6.
            Dim PortsArr() As String = Split(_TextBoxRef.Text, " ")

            For Each SplitPort In PortsArr

                Dim CPort As Integer = -1
                Try
                    CPort = SplitPort
                    ' Any entry that does not convert, or whose index falls outside the list,
                    ' throws and is skipped silently.
                    CheckedListBox1.SetItemChecked((CPort - 1), True)
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub
    Private Sub CMDCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMDCancel.Click
        Me.Close()
    End Sub

    Private Sub CMDOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMDOK.Click
        Dim PortsStr As String = ""


        Dim iItem As Integer
        ' Each checked item is converted to Integer and appended with a space separator. Checked
        ' items 3 and 7 give "3 7", and no checked items give an empty string.
        For Each iItem In CheckedListBox1.CheckedItems
            If PortsStr <> "" Then
                PortsStr &= " "
            End If
            PortsStr &= iItem.ToString
        Next

        _TextBoxRef.Text = PortsStr

        Me.Close()
    End Sub
End Class
