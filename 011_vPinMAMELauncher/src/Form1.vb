' Launches a pinball ROM through the VPinMAME wrapper from command-line arguments, without showing
' a normal window. Main parses the arguments into shared fields and then constructs Form1, so
' those fields must be set before construction. The constructor does all the work before it
' returns. With a table path, it creates a cb2s instance and then either drives the ROM or waits
' for the form to close and kills backglass server processes. Without a table path, it only drives
' the ROM, polling the controller and setting switches until it stops running.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports vpinmamelib
Imports System.Threading
Imports System.IO

Public Class Form1


    Public Shared ROM As String

    Private Shared PosX As Integer
    Private Shared PosY As Integer
    Private Shared Hidden As Boolean
    ''' <summary>
    ''' True only when exactly five arguments are given and the fifth is -realdmdsize, ignoring
    ''' case.
    ''' </summary>
    Private Shared UseRealDMDSize As Boolean

    Private Shared Table As String
    ''' <summary>
    ''' Set, together with Table, only when six or more arguments are given; a non-empty value
    ''' selects the backglass branch of the constructor.
    ''' </summary>
    Private Shared TablePath As String

    Public Sub New()
        InitializeComponent()
        If TablePath <> "" Then
            Dim B2S As New cb2s(0, "", Table, TablePath, Hidden, PosX, PosY)

            Dim Passes As Integer
            Passes = 0

            If ROM <> "" Then
                Dim Game As New VPinMAME(0, ROM, Hidden, PosX, PosY, False)
                ' The switches are set again on every pass while the controller runs; ROM names
                ' containing cw_ skip switch 22, and names containing dw_ also get switch 82.
                While Game.IsControllerRunning = True

                    If Not Game.LastRom.Contains("cw_") Then
                        Game.controller.Switch(22) = True
                    End If

                    If Game.LastRom.Contains("dw_") Then
                        Game.controller.Switch(82) = True
                    End If

                    ' The first 500 passes sleep 12 ms and later ones sleep 20 ms, so 500 × 12 ms
                    ' gives about six seconds of faster polling.
                    If Passes < 500 Then
                        Passes += 1
                        Thread.Sleep(12)
                    Else
                        Thread.Sleep(20)
                    End If
                End While
                If Game.IsControllerRunning = True Then
                    Game.controller.Stop()
                End If
            Else

                ' Shrinks and minimizes the form, shows it once so its window exists, then hides
                ' it, so Me.Created stays true while nothing is visible.
                Me.Width = 1
                Me.Height = 1

                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Me.WindowState = FormWindowState.Minimized

                Me.Show()
                System.Windows.Forms.Application.DoEvents()

                Me.Visible = False

                ' Blocks the constructor while pumping messages until the form's window is
                ' destroyed; only then are the server processes killed.
                While Me.Created
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(20)
                End While

                ' InStr = 1 matches process names that start with the server name, ignoring case.
                ' A process that ends during the scan, or can't be killed, is skipped.
                For Each proc In Process.GetProcesses
                    Try
                        If InStr(LCase(proc.ProcessName), LCase("B2SBackglassServerEXE")) = 1 Then
                            proc.Kill()
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If
        Else
            ' Sizes the form to 128 by 32 and pumps messages so the resize takes effect before the
            ' controller is created with the same flag.
            If UseRealDMDSize = True Then
                Me.Width = 128
                Me.Height = 32
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim Game As New VPinMAME(0, ROM, Hidden, PosX, PosY, UseRealDMDSize)

            Dim Passes As Integer
            Passes = 0
            While Game.IsControllerRunning = True

                If Not Game.LastRom.Contains("cw_") Then
                    Game.controller.Switch(22) = True
                End If

                If Game.LastRom.Contains("dw_") Then
                    Game.controller.Switch(82) = True
                End If

                If Passes < 500 Then
                    Passes += 1
                    Thread.Sleep(12)
                Else
                    Thread.Sleep(20)
                End If
            End While
            If Game.IsControllerRunning = True Then
                Game.controller.Stop()
            End If
        End If
    End Sub

    <STAThread()> _
    Public Shared Sub Main(CmdArgs() As String)
        ' UBound is the last index, so at least four arguments are needed; with fewer, Main
        ' returns without doing anything.
        If UBound(CmdArgs) >= 3 Then
            Try
                ROM = CmdArgs(0)

                ' These are implicit conversions from String, so a non-numeric position or an
                ' unconvertible Hidden value throws, and the empty catch ends Main silently.
                PosX = CmdArgs(1)
                PosY = CmdArgs(2)

                Hidden = CmdArgs(3)

                If UBound(CmdArgs) = 4 Then
                    If LCase(CmdArgs(4)) = "-realdmdsize" Then
                        UseRealDMDSize = True
                    End If
                End If


                ' With six or more arguments, the fifth names a table file whose base name becomes
                ' Table and the sixth is the table path; -realdmdsize is not checked here.
                If UBound(CmdArgs) > 4 Then
                    Table = Path.GetFileNameWithoutExtension(CmdArgs(4))
                    TablePath = CmdArgs(5)
                End If

                Dim Dummy As New Form1

                ' Reading Handle forces the window to be created, so Created is true for the loop
                ' below.
                Dim IGNORE As IntPtr = Dummy.Handle


                ' Keeps the process alive, pumping messages every 90 ms, until the form's window
                ' is destroyed.
                While Dummy.Created
                    System.Windows.Forms.Application.DoEvents()
                    Thread.Sleep(90)
                End While

            Catch ex As Exception

            End Try
        End If
    End Sub


End Class

