Imports System.ComponentModel

Public Class frmMain
    ''' <summary>
    ''' Set only by the tray Exit item or a Windows session-end message; while False, closing the
    ''' window just sends it to the tray.
    ''' </summary>
    Private forceClose As Boolean = False
    Private Const WM_QUERYENDSESSION As Integer = &H11

    Private Sub frmMain_Load(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False
        notifyIcon.Icon = Me.Icon
        Me.Text = "Lengow serveur"
        notifyIcon.Text = "Lengow serveur"

        extLengowProcess.defs.InitLengowData("Server=(local);Database=Detail;User id=sa;Password=<password>")

        ' "Delais" is read in hours and converted to milliseconds, e.g. 2 → 2 × 3600 × 1000 =
        ' 7,200,000. The product is Integer arithmetic, so the value must stay at or below 596
        ' hours.
        UpdateTimer.Interval = CInt(extLengowProcess.defs.gOpt.GetOption("Delais")) * 3600 * 1000
        UpdateTimer.Start()

        txtOutput.Text &= "Serveur démarré" & vbCrLf

        notifyIcon.Visible = True

        ' The server starts hidden, with only the tray icon showing.
        Me.Hide()
    End Sub

    Private Sub LaunchGeneration()
        ' Options are reloaded on every run, so an edited delay is used when the timer is
        ' restarted below.
        extLengowProcess.defs.gOpt.LoadOptions()
        ' The timer is stopped for the whole run so that no tick can start a second generation,
        ' then restarted with the fresh interval.
        UpdateTimer.Stop()
        Dim msg As String = ""

        txtOutput.AppendText(String.Format("{0:f} - Début de la génération du catalogue" & vbCrLf, Now))
        ' Lets the form paint the start line before the blocking generation call.
        Application.DoEvents()
        If extLengowProcess.cCatalog.Generate(msg) = False Then
            txtOutput.AppendText("Erreur: " & msg & vbCrLf)
            ' On failure the window is brought up so that the error line is seen.
            MaxMe()
        End If
        txtOutput.AppendText(String.Format("{0:f} - Fin de la génération du catalogue" & vbCrLf, Now))
        UpdateTimer.Interval = extLengowProcess.defs.gOpt.GetOption("Delais") * 3600 * 1000
        UpdateTimer.Start()
    End Sub

    Private Sub ResizeWindow()
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Hide()
            notifyIcon.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the window from the tray, hides the icon and scrolls the log to its last line.
    ''' </summary>
    Private Sub MaxMe()
        Me.Show()
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
            Me.CenterToScreen()
            Me.Activate()
        End If
        notifyIcon.Visible = False
        txtOutput.SelectionStart = txtOutput.TextLength
        txtOutput.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Returns True only when a non-empty copy of fileName reaches the update folder. A zero-length
    ''' download is deleted and counts as failure, as does any exception.
    ''' </summary>
    Private Function UpdateModule(ByVal fileName As String) As Boolean
        Dim url As String = $"{Syvoza.slTools.cTools.SyvozaInfoURL()}/transfer/ExtMod/{fileName}"
        Dim fic As String = $"{Application.StartupPath}\update\{fileName}"
        Try
            'download file into Admin/Update folder
            If My.Computer.FileSystem.FileExists(fic) Then My.Computer.FileSystem.DeleteFile(fic)
            ' Arguments: no credentials, show progress UI, 10,000 ms timeout, overwrite.
            My.Computer.Network.DownloadFile(url, fic, "", "", True, 10000, True)

            If My.Computer.FileSystem.FileExists(fic) Then
                If My.Computer.FileSystem.GetFileInfo(fic).Length = 0 Then
                    My.Computer.FileSystem.DeleteFile(fic)
                Else
                    txtOutput.Text &= String.Format("{0:f} - Transfert de {1} réussi." & vbCrLf, Now, fileName)
                    Return True
                End If
            End If
        Catch e As Exception
            Syvoza.slTools.SyvozaMessage.Show("Une erreur s'est produite durant le transfert du fichier:", e.Message, "Mise à jour extension")
            If My.Computer.FileSystem.FileExists(fic) Then My.Computer.FileSystem.DeleteFile(fic)
        End Try
        Return False
    End Function

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Marking a session end lets the Closing handler allow the close instead of cancelling it,
        ' so logoff is not held up.
        If m.Msg = WM_QUERYENDSESSION Then
            forceClose = True
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As CancelEventArgs) Handles Me.Closing
        If forceClose = True Then
            notifyIcon.Visible = False
        Else
            ' Minimizing raises Resize, which hides the form to the tray.
            Me.WindowState = FormWindowState.Minimized
            e.Cancel = True
        End If
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ResizeWindow()
    End Sub

    Private Sub mnuTrayExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrayExit.Click
        forceClose = True
        Me.Close()
    End Sub

    Private Sub notifyIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles notifyIcon.DoubleClick
        MaxMe()
    End Sub

    Private Sub mnuTrayShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrayShow.Click
        MaxMe()
    End Sub

    Private Sub mnuTrayPublish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrayPublish.Click
        LaunchGeneration()
    End Sub

    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick
        LaunchGeneration()
    End Sub

    Private Sub mnuTrayUpdate_Click(sender As Object, e As EventArgs) Handles mnuTrayUpdate.Click
        ' AndAlso skips the DLL download if the executable download failed. The files are only
        ' downloaded, not installed.
        If UpdateModule("extLengowSrv.exe") AndAlso UpdateModule("extLengowProcess.dll") Then
            Syvoza.slTools.SyvozaMessage.Show("Les fichiers doivent être déplacés depuis le répertoire Admin/Update", "Mise à jour extension", Syvoza.slTools.SyvozaMessageBoxButtons.Ok, MessageBoxIcon.Information)
        End If
    End Sub
End Class
