Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite
Imports extLengowSrv

' Runs frmMain as the program does, on a thread of its own, against the SQL Server stand-in.
Public Class frmMainTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh random folder is created once per test run and shared by every test, so the database
    ''' and catalog file carry over between tests.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private Shared ReadOnly Catalog As String = Path.Combine(Folder, "catalogue.xml")
    Private form As frmMain

    Shared Sub New()
        ' Detail.db does not yet exist in the new folder, so Start runs schema.sql; the two
        ' articles and the Fichier path are then written straight to the SQLite file.
        SqlServer.Start({Path.Combine(Folder, "Detail.db"), "schema.sql"})
        Exec("INSERT INTO Articles VALUES (@1, @2, @3, @4, @5)", "A1", "Chaise", "Une chaise", 12.5, 3)
        Exec("INSERT INTO Articles VALUES (@1, @2, @3, @4, @5)", "A2", "Table", "Une table", 99.9, 1)
        Exec("UPDATE Options SET Valeur = @1 WHERE Nom = 'Fichier'", Catalog)
    End Sub

    Private Shared Sub Exec(sql As String, ParamArray values As Object())
        ' A new connection per call commits at once, so the server's connections see the change on
        ' their next query; parameters are named @1, @2 and so on, in the order given.
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Folder, "Detail.db")), cmd As New SqliteCommand(sql, cn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@" & (i + 1), values(i))
            Next
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub Start()
        Dim loaded As New ManualResetEvent(False)
        ' The form gets its own thread and message loop; loaded is set from that thread inside
        ' Load, and WaitOne keeps the test thread waiting until then.
        Call New Thread(Sub()
                            form = New frmMain
                            AddHandler form.Load, Sub() loaded.Set()
                            Application.Run(form)
                        End Sub).Start()
        loaded.WaitOne()
        Thread.Sleep(1000)
    End Sub

    Private Sub Ui(action As Action)
        ' Invoke runs the action on the form's thread and waits for it, because controls may only
        ' be touched from the thread that made them.
        form.Invoke(action)
    End Sub

    Private Sub Raise(target As Object, onEvent As String)
        ' Calls the protected OnTick or OnDoubleClick by name to fire the event at once, without
        ' waiting for a real timer or click.
        Ui(Sub() target.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {EventArgs.Empty}))
    End Sub

    ' The window manager answers a while later.
    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        ' Polls every 50 ms for up to 5 seconds, then checks once more, so a condition that
        ' becomes true at the limit still passes.
        Dim limit = Now.AddSeconds(5)
        While Not condition() AndAlso Now < limit
            Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ' Clicks Mise à jour, then OK on each message box, as a user would; returns their captions.
    Private Function Updating() As List(Of String)
        Dim boxes As New List(Of String)
        ' BeginInvoke is used because the click does not finish while a modal box is open; each
        ' Invoke below runs inside that box's loop, records every other open form's caption and
        ' presses its default button. An empty list means no box was shown.
        Dim click = form.BeginInvoke(New Action(AddressOf form.mnuTrayUpdate.PerformClick))
        While Not click.IsCompleted
            Ui(Sub()
                   For Each box In Application.OpenForms.OfType(Of Form).Where(Function(x) x IsNot form).ToList()
                       boxes.Add(box.Text)
                       box.AcceptButton.PerformClick()
                   Next
               End Sub)
            Thread.Sleep(100)
        End While
        Return boxes
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' QuitClosesForReal has already disposed the form, so it is disposed here only if still
        ' alive.
        If Not form.IsDisposed Then Ui(AddressOf form.Dispose)
    End Sub

    <Fact>
    Public Sub StartLogsAndArmsTimerFromDelais()
        Start()
        Assert.Contains("Serveur démarré", form.txtOutput.Text)
        ' 24 × 3600 × 1000 = 86,400,000 ms, which matches 24 hours from option Delais in the
        ' database.
        Assert.Equal(24 * 3600 * 1000, form.UpdateTimer.Interval)
        Assert.True(form.UpdateTimer.Enabled)
        ' The program starts in the tray, with the window hidden.
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub PublishWritesCatalogOrLogsErrorAndShowsWindow()
        Start()
        Ui(AddressOf form.mnuTrayPublish.PerformClick)
        Assert.Contains("<id>A1</id>", File.ReadAllText(Catalog))
        Assert.Contains("<title>Table</title>", File.ReadAllText(Catalog))
        Assert.Contains("Fin de la génération du catalogue", form.txtOutput.Text)

        ' The folder "absent" does not exist, so writing the catalog fails; Fichier is restored
        ' before the asserts so that later tests get a good path even if an assert fails.
        Exec("UPDATE Options SET Valeur = @1 WHERE Nom = 'Fichier'", Path.Combine(Folder, "absent", "x.xml"))
        Ui(AddressOf form.mnuTrayPublish.PerformClick)
        Exec("UPDATE Options SET Valeur = @1 WHERE Nom = 'Fichier'", Catalog)
        Assert.Contains("Erreur: ", form.txtOutput.Text)
        Assert.True(WaitFor(Function() form.Visible))
    End Sub

    <Fact>
    Public Sub TimerTickPublishesAndRearmsFromReloadedDelais()
        Start()
        ' The file is deleted so that File.Exists can prove the tick wrote a new catalog.
        File.Delete(Catalog)
        Exec("UPDATE Options SET Valeur = @1 WHERE Nom = 'Delais'", 2)
        ' Delais is set to 2 before the tick and put back to 24 right after, since the database is
        ' shared; an interval of 7,200,000 ms shows the value was read again during the tick.
        Raise(form.UpdateTimer, "OnTick")
        Exec("UPDATE Options SET Valeur = @1 WHERE Nom = 'Delais'", 24)
        Assert.True(File.Exists(Catalog))
        Assert.Equal(2 * 3600 * 1000, form.UpdateTimer.Interval)
    End Sub

    <Fact>
    Public Sub UpdateDownloadsBothFilesOrShowsErrorAndLeavesNoPartialFile()
        ' The files are served from transfer/ExtMod under Folder, whose file: URI becomes
        ' SYVOZA_INFO_URL; cTools reads that variable on each call.
        Dim server = Directory.CreateDirectory(Path.Combine(Folder, "transfer", "ExtMod")).FullName
        Dim target = Path.Combine(Application.StartupPath, "update")
        ' Clearing the update folder keeps files from an earlier run from passing the checks.
        If Directory.Exists(target) Then Directory.Delete(target, True)
        Dim dll = Path.Combine(server, "extLengowProcess.dll"), updated = Path.Combine(target, "extLengowProcess.dll")
        File.WriteAllText(Path.Combine(server, "extLengowSrv.exe"), "exe")
        File.WriteAllText(dll, "dll")
        Environment.SetEnvironmentVariable("SYVOZA_INFO_URL", New Uri(Folder).AbsoluteUri)
        Start()
        ' With both files present, one box named Mise à jour extension appears and the dll lands
        ' in the update folder.
        Assert.Equal({"Mise à jour extension"}, Updating())
        Assert.Equal("dll", File.ReadAllText(updated))
        Assert.Contains("Transfert de extLengowSrv.exe réussi.", form.txtOutput.Text)

        ' An empty dll must produce no box and leave no file behind.
        File.WriteAllText(dll, "")
        Assert.Empty(Updating())
        Assert.False(File.Exists(updated))

        File.Delete(dll)
        ' With the dll missing, the box appears again, but no file is left in the update folder.
        Assert.Equal({"Mise à jour extension"}, Updating())
        Assert.False(File.Exists(updated))
    End Sub

    <Fact>
    Public Sub ShowAndTrayDoubleClickBringTheWindowUp()
        Start()
        Ui(AddressOf form.mnuTrayShow.PerformClick)
        ' Showing the window is expected to hide the tray icon.
        Assert.True(WaitFor(Function() form.Visible AndAlso Not form.notifyIcon.Visible))
        Ui(AddressOf form.Hide)
        Raise(form.notifyIcon, "OnDoubleClick")
        Assert.True(WaitFor(Function() form.Visible))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub CloseOrMinimizeHidesToTray(closing As Boolean)
        Start()
        Ui(AddressOf form.mnuTrayShow.PerformClick)
        Assert.True(WaitFor(Function() form.Visible))
        ' Both closing and minimizing must only hide the window to the tray; the form staying
        ' undisposed shows that the close was cancelled.
        Ui(Sub() If closing Then form.Close() Else form.WindowState = FormWindowState.Minimized)
        Assert.True(WaitFor(Function() Not form.Visible AndAlso form.notifyIcon.Visible))
        Assert.False(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub QuitClosesForReal()
        Start()
        ' Unlike closing the window, Quit must dispose the form.
        Ui(AddressOf form.mnuTrayExit.PerformClick)
        Assert.True(WaitFor(Function() form.IsDisposed))
    End Sub
End Class
