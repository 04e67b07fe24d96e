' The form watches for a running PCDLRN process, attaches to its COM application object, and keeps
' the name of the most recently loaded probe in LastProbe.txt inside a configurable output folder.
' The execution and closing events arrive from the application and only set flags; polling timers
' on the UI thread read those flags, update the label and write the file. A probe name comes
' either from a marked load-probe command executed on a machine other than OFFLINE, or from the
' registry after the probe selection dialog closes. A process-polling timer connects when the
' process appears and closes the form when it disappears after a connection.
Imports System.IO
Imports System.Threading

Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime
Imports System.Runtime.InteropServices
Public Class Form1




    Private PcdApp As PCDLRN.Application
    Private sMyProbe As String
    ''' <summary>
    ''' "NoSelected" marks that no registry name is pending; SaveProbeToFile then saves sMyProbe
    ''' instead and sets this back to "NoSelected" after writing.
    ''' </summary>
    Private sMySelectedProbe As String = "NoSelected"
    Private bProbeChanged As Boolean
    Private bWasConnected As Boolean
    Private bPcdClosed As Boolean
    Private sOutputFolder As String
    ''' <summary>
    ''' True from an executed marked load-probe command until the next executed command or the end
    ''' of execution completes or discards the change.
    ''' </summary>
    Private bProbeChangeStarted As Boolean
    Private bProbeSelectionDialogClosed As Boolean

    ''' <summary>
    ''' Declared WithEvents, so assigning it in PcdConnect attaches the Handles methods below, and
    ''' setting it to Nothing in PcdRelease detaches them.
    ''' </summary>
    Private WithEvents PcdAppEvents As PCDLRN.ApplicationObjectEvents

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Set the title with the name of the assembly and version of the program
            Me.Text = My.Application.Info.AssemblyName & " " & "Version " _
              & My.Application.Info.Version.ToString
            ' Connecting here covers an already running process; the timer started next catches
            ' one that starts later.
            If ProcessActive("PCDLRN") Then
                PcdConnect()
            End If
            TimerProcessActive.Enabled = True
            If File.Exists(My.Application.Info.DirectoryPath & "\OutputFolder.ini") Then
                ' The file content, trimmed of spaces and line breaks, is the folder path.
                sOutputFolder = File.ReadAllText(My.Application.Info.DirectoryPath & "\OutputFolder.ini").Trim()
            Else
                ' The default is written back so the next start reads the same folder from the ini
                ' file.
                sOutputFolder = "C:\Temp"
                File.WriteAllText(My.Application.Info.DirectoryPath & "\OutputFolder.ini", sOutputFolder)
            End If
            ' Restores the label to the probe saved in the previous session.
            Dim LastProbeFile As String = Path.Combine(sOutputFolder, "LastProbe.txt")
            If File.Exists(LastProbeFile) Then
                sMyProbe = File.ReadAllText(LastProbeFile)
                lblProbeName.Text = sMyProbe
            End If
            Me.TopMost = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub PcdConnect()
        Try
            PcdApp = GetObject("", "PCDLRN.Application")
            PcdApp.WaitUntilReady(60)
            PcdApp.Visible = True
            ' Attaching the events object must come after the application object is obtained.
            PcdAppEvents = PcdApp.ApplicationEvents
            ' Flags are cleared so a leftover flag from an earlier session does not trigger a save
            ' or a close.
            bProbeChanged = False
            TimerLoadProbe.Interval = 10
            TimerLoadProbe.Enabled = True
            bPcdClosed = False
            TimerPcdmisClosed.Interval = 1000
            TimerPcdmisClosed.Enabled = True
            bProbeSelectionDialogClosed = False
            TimerProbeSelectionDialog.Interval = 1000
            TimerProbeSelectionDialog.Enabled = True
            lblStatus.BackColor = Color.Green
            ' Set only after every step succeeded; if one throws, a first connection stays unset
            ' and the process timer tries again on its next tick.
            bWasConnected = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub PcdAppEvents_OnObjectExecuted(PartProg As PCDLRN.PartProgram, Cmmd As PCDLRN.Command) Handles _
      PcdAppEvents.OnObjectExecuted
        If PartProg.ActiveMachine.Name <> "OFFLINE" Then
            ' Both conditions are evaluated because And does not short-circuit. Example: a marked
            ' load-probe command stores its file name, then the following executed command, of any
            ' other kind, sets bProbeChanged for TimerLoadProbe.
            If Cmmd.IsLoadProbe And Cmmd.Marked Then
                sMyProbe = Cmmd.LoadProbeCommand.FileName
                bProbeChangeStarted = True
            ElseIf bProbeChangeStarted Then
                bProbeChangeStarted = False
                bProbeChanged = True
            End If

        End If
    End Sub

    Sub SaveProbeToFile()
        Try
            If sMySelectedProbe = "NoSelected" Then
                sMySelectedProbe = sMyProbe
            End If
            Me.lblProbeName.Text = sMySelectedProbe
            ' Repaints at once, before the file write.
            Me.Refresh()
            Dim LastProbeFile = Path.Combine(sOutputFolder, "LastProbe.txt")
            ' Overwrites the whole file with the single probe name.
            File.WriteAllText(LastProbeFile, sMySelectedProbe)
            sMySelectedProbe = "NoSelected"
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub TimerLoadProbe_Tick(sender As Object, e As EventArgs) Handles TimerLoadProbe.Tick
        Try
            If bProbeChanged Then
                ' Cleared before saving so one change produces one save.
                bProbeChanged = False
                lblProbeName.BackColor = Color.Blue
                lblProbeName.ForeColor = Color.White
                ' TimerBackColor restores the normal colors after five seconds.
                TimerBackColor.Interval = 5000
                TimerBackColor.Enabled = True
                SaveProbeToFile()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Shared Function ProcessActive(Optional ProcessName As String = "PCDLRN") As Boolean

        ' Prüft ob eine Prozess vorhanden ist
        Try
            ' Matches by process name without the .exe extension; after an error box the function
            ' returns False.
            Return Process.GetProcessesByName(ProcessName).Length > 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return False
    End Function

    Private Sub TimerProcessActive_Tick(sender As Object, e As EventArgs) Handles TimerProcessActive.Tick
        Try
            If ProcessActive("PCDLRN") Then
                If Not bWasConnected Then
                    ' The timer waits while PcdConnect runs, so a failed connection shows one error
                    ' box at a time.
                    TimerProcessActive.Enabled = False
                    PcdConnect()
                    TimerProcessActive.Enabled = True
                End If
            Else
                ' Before any connection the form only shows red and keeps waiting; after a
                ' connection, losing the process closes the form.
                lblStatus.BackColor = Color.Red
                If bWasConnected Then
                    Close()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub PcdAppEvents_OnClosingApplication(UserExit As Boolean, LockObjectCount As Integer) Handles PcdAppEvents.OnClosingApplication
        bPcdClosed = True
    End Sub

    Private Sub TimerPcdmisClosed_Tick(sender As Object, e As EventArgs) Handles TimerPcdmisClosed.Tick
        Try
            If bPcdClosed Then
                ' PcdRelease returns True on every path, so Close always follows once the closing
                ' event has set the flag.
                If PcdRelease() Then Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Function PcdRelease() As Boolean
        Try
            If Not (PcdApp Is Nothing) Then
                ' The events object is released before the application object; nothing is done
                ' when no connection exists.
                ReleaseComObject(PcdAppEvents)
                PcdAppEvents = Nothing
                ReleaseComObject(PcdApp)
                PcdApp = Nothing
                ' After a three-second wait, the first process named PCDLRN that is still running
                ' is ended and waited on.
                Thread.Sleep(3000)
                Dim processes() As Process = Process.GetProcessesByName("PCDLRN")
                If processes.Length > 0 Then
                    processes(0).Kill()
                    processes(0).WaitForExit()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return True
    End Function

    Private Sub TimerBackColor_Tick(sender As Object, e As EventArgs) Handles TimerBackColor.Tick
        Try
            ' Disabling on the first tick makes the timer one-shot: each highlight lasts one
            ' interval.
            TimerBackColor.Enabled = False
            lblProbeName.BackColor = SystemColors.Control
            lblProbeName.ForeColor = SystemColors.ControlText
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub PcdAppEvents_OnDialogOpen(Dialog As PCDLRN.DmisDialog) Handles PcdAppEvents.OnDialogOpen
        ' Only the probe file selection dialog is of interest; other dialogs are ignored.
        If Dialog.Type = PCDLRN.DialogTypes.SelectProbeFileDialog Then
            If Me.InvokeRequired Then
                ' Erstelle eine Aktion, die auf dem UI-Thread ausgeführt werden soll
                Me.Invoke(New Action(Sub()
                                         lblProbeName.BackColor = Color.LightBlue
                                         lblProbeName.Text = "ProbeSelectionDialog"
                                     End Sub))
            Else
                ' Wenn bereits auf dem UI-Thread, direkt aktualisieren
                lblProbeName.BackColor = Color.LightBlue
                lblProbeName.Text = "ProbeSelectionDialog"
            End If
        End If
    End Sub

    Private Sub PcdAppEvents_OnDialogClose(Dialog As PCDLRN.DmisDialog) Handles PcdAppEvents.OnDialogClose
        If Dialog.Type = PCDLRN.DialogTypes.SelectProbeFileDialog Then
            If Me.InvokeRequired Then
                ' Erstelle eine Aktion, die auf dem UI-Thread ausgeführt werden soll
                Me.Invoke(New Action(Sub()
                                         lblProbeName.Text = "Waiting for JSON..."
                                     End Sub))
            Else
                ' Wenn bereits auf dem UI-Thread, direkt aktualisieren
                lblProbeName.Text = "Waiting for JSON..."
            End If
            ' The registry read happens later in TimerProbeSelectionDialog_Tick on the UI thread,
            ' not in this handler.
            bProbeSelectionDialogClosed = True
        End If
    End Sub

    Private Sub PcdAppEvents_OnEndExecution(PartProg As PCDLRN.PartProgram, TerminationType As Integer) Handles PcdAppEvents.OnEndExecution
        ' Completes a change whose load-probe command was the last one executed, when the
        ' termination type is 1.
        If bProbeChangeStarted And TerminationType = 1 Then
            bProbeChangeStarted = False
            bProbeChanged = True
        End If
        ' Any other termination type discards both an open change and a completed one that the
        ' timer has not yet saved.
        If TerminationType <> 1 Then
            bProbeChangeStarted = False
            bProbeChanged = False
        End If
    End Sub

    Private Sub PcdProbeSelectionDialogClosed()
        Try
            ' Blocks the UI thread for three seconds before the registry is read.
            Thread.Sleep(3000)
            lblProbeName.Text = "Reading JSON..."
            ' A missing or empty registry value becomes "NoSelected", so the probe from the load
            ' command is saved instead of an empty name.
            sMySelectedProbe = PcdApp.GetRegistryString("USER_Option", "LastProbeFile", "")
            If sMySelectedProbe = "" Then sMySelectedProbe = "NoSelected"
            lblProbeName.Text = sMySelectedProbe
            lblProbeName.BackColor = Color.Blue
            lblProbeName.ForeColor = Color.White
            TimerBackColor.Interval = 5000
            TimerBackColor.Enabled = True
            ' Saves the registry name, or sMyProbe when the registry gave none.
            SaveProbeToFile()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub TimerProbeSelectionDialog_Tick(sender As Object, e As EventArgs) Handles TimerProbeSelectionDialog.Tick
        Try

            If bProbeSelectionDialogClosed Then
                ' Cleared before handling so one dialog close leads to one registry read.
                bProbeSelectionDialogClosed = False
                PcdProbeSelectionDialogClosed()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
