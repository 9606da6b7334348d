Imports System.IO

' The settings file, the master password, settings.dat, options, tray and closing.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class SettingsTests
    Private f As frmMain
    ''' <summary>
    ''' The test's own folder: NewFolder makes it current, settings.enc is looked for in it, and
    ''' RunExe starts the real program there.
    ''' </summary>
    Private dir As String

    <SetUp>
    Public Sub OpenInNewFolder()
        dir = NewFolder()
        Reset()
        ' Start comes after the folder is made current, so the window first loads from a folder
        ' that holds only plink.exe.
        f = Start()
        f.tsmiCheckUpdates.Checked = False
    End Sub

    Private Sub AddSocks(ByVal name As String, ByVal host As String, ByVal port As String)
        ' An empty IP makes Fill build a SOCKS tunnel; user and password are both "tunnel", and
        ' the SSH port is set to 2222.
        Fill(name, host, "tunnel", "tunnel", "", port)
        f.txtPort.Text = "2222"
        f.btnAdd.PerformClick()
    End Sub

    ' File > Save settings, answering Yes to saving without a master password
    Private Sub Save()
        ' Answers are used in this order: Yes to saving without a master password, then OK to the
        ' message that follows.
        Answer(DialogResult.Yes, DialogResult.OK)
        f.SaveSettingsToEncryptedFileToolStripMenuItem.PerformClick()
    End Sub

    ' A row's texts, then the password it keeps
    Private Function RowAndPassword(ByVal i As Integer) As String
        Return Row(i) & "|" & f.lvList.Items(i).SubItems(2).Tag
    End Function

    ' A dialog's button, clicked once the dialog's own loop runs
    Private Shared Sub Click(ByVal button As Button)
        ' The click is posted rather than made at once, so it runs after the answering timer's
        ' tick has returned.
        button.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    Private Sub EnterMasterPassword(ByVal password As String)
        Expect("frmMasterPassword", Sub(d)
                                        CType(d, frmMasterPassword).txtPassword.Text = password
                                        ' Passing Nothing means refusing: Cancel is clicked
                                        ' instead of OK.
                                        Click(If(password Is Nothing, CType(d, frmMasterPassword).btnCancel, CType(d, frmMasterPassword).btnOK))
                                    End Sub)
    End Sub

    <Test>
    Public Sub SaveWithoutPasswordThenStartLoadsTunnelsAndOptions()
        ' These options are changed before saving and must come back after the restart, with
        ' failure popups still on.
        AddSocks("proxy", "127.0.0.1", "1080")
        f.cbReconnectOnLost.Checked = True
        f.cbPopupSuccess.Checked = False
        Save()
        Assert.That(Messages(0), Does.StartWith("You have not set the master password"))
        Assert.That(File.Exists(Path.Combine(dir, "settings.enc")))
        ' Start reopens the window in the same folder, so it reads the file that was just written.
        f = Start()
        Assert.That(RowAndPassword(0), [Is].EqualTo("proxy|127.0.0.1|tunnel|No|SOCKS over Proxy on 1080|tunnel"))
        Assert.That(f.cbReconnectOnLost.Checked And Not f.cbPopupSuccess.Checked And f.cbPopupFailure.Checked)
        ' Settings loaded without a master password leave saving enabled, unlike the cancelled
        ' prompt further down.
        Assert.That(f.SaveSettingsToEncryptedFileToolStripMenuItem.Enabled)
    End Sub

    <Test>
    Public Sub MasterPasswordIsAskedAtTheNextStart()
        AddSocks("secret", "127.0.0.1", "1080")
        ' Steps are matched in queue order: the confirmation "px" fails, and the still-open dialog
        ' is left alone until the mismatch box has its OK. The second step then fixes only the
        ' confirmation, since the password box kept its text, and the last OK closes the "All
        ' saved" box.
        Expect("frmSetPassword", Sub(d)
                                     CType(d, frmSetPassword).txtPassword.Text = "mot de passe é"
                                     CType(d, frmSetPassword).txtConfirm.Text = "px"
                                     Click(CType(d, frmSetPassword).btnOK)
                                 End Sub)
        Answer(DialogResult.OK)
        Expect("frmSetPassword", Sub(d)
                                     CType(d, frmSetPassword).txtConfirm.Text = "mot de passe é"
                                     Click(CType(d, frmSetPassword).btnOK)
                                 End Sub)
        Answer(DialogResult.OK)
        f.SetMasterPasswordToolStripMenuItem.PerformClick()
        Assert.That(Messages(0), Does.Contain("do not match"))
        Assert.That(Messages(1), Does.StartWith("All saved to settings.enc"))

        ' The next start must show the master-password dialog; Pending being 0 proves that the
        ' queued step found the dialog and answered it.
        EnterMasterPassword("mot de passe é")
        f = Start()
        Assert.That(Pending(), [Is].EqualTo(0), "the password was not asked")
        Assert.That(RowAndPassword(0), [Is].EqualTo("secret|127.0.0.1|tunnel|No|SOCKS over Proxy on 1080|tunnel"))

        ' Cancelling the prompt loads no tunnels and disables File > Save.
        EnterMasterPassword(Nothing)
        f = Start()
        Assert.That(f.lvList.Items.Count, [Is].EqualTo(0))
        Assert.That(f.SaveSettingsToEncryptedFileToolStripMenuItem.Enabled, [Is].False)

        ' The real program is then given the wrong password "x"; its error box, titled with the
        ' program name alone, is closed with Return, and the program must end with the file's
        ' bytes unchanged.
        Dim saved As Byte() = File.ReadAllBytes("settings.enc")
        Dim p As Process = RunExe(dir)
        Assert.That(Press("Master password", "x", "Return"), "the password was not asked")
        Assert.That(Press("^EasyTunnel$", "Return"), "no error message")
        Assert.That(p.WaitForExit(20000), "the program did not end")
        Assert.That(File.ReadAllBytes("settings.enc"), [Is].EqualTo(saved))
    End Sub

    <Test>
    Public Sub OldSettingsDatIsConvertedThenLoaded()
        ' Twelve values come first, then two tunnels of seven values each; "pw", the first value,
        ' is also what is typed at the master-password prompt below.
        Dim lines As String() = {"pw", "host1", "bob", "bobpw", "rdp", "22", "3390", "10.0.0.9", "3389", "True", "True", "2",
                                 "rdp", "host1", "bob", "bobpw", "No", "3390:10.0.0.9:3389", "22",
                                 "proxy", "host2", "amy", "amypw", "No", "SOCKS over Proxy on 8080", "443"}
        File.WriteAllLines(Path.Combine(dir, "settings.dat"), lines.Select(Function(l) Crypt(l)))
        Dim p As Process = RunExe(dir)
        ' At start the real program converts the file, shows a message and ends; settings.dat must
        ' then be gone.
        Assert.That(Press("^EasyTunnel$", "Return"), "no message about the conversion")
        Assert.That(p.WaitForExit(20000), "the program did not end")
        Assert.That(File.Exists("settings.dat"), [Is].False)
        EnterMasterPassword("pw")
        f = Start()
        Assert.That(RowAndPassword(0), [Is].EqualTo("rdp|host1|bob|No|3390:10.0.0.9:3389|bobpw"))
        Assert.That(RowAndPassword(1), [Is].EqualTo("proxy|host2|amy|No|SOCKS over Proxy on 8080|amypw"))
        ' The seventh value of the second tunnel, 443, ends up in the Tag of the row's fifth
        ' column.
        Assert.That(f.lvList.Items(1).SubItems(4).Tag, [Is].EqualTo("443"))
    End Sub

    <Test>
    Public Sub StartMinimizedAndConnectAllOnStartup()
        AddSocks("proxy", "127.0.0.1", "1081")
        f.cbStartMinimized.Checked = True
        f.cbConnectAllOnStartup.Checked = True
        Save()
        f = Start()
        ' With both options saved, the restarted window sits in the tray and not on screen, and
        ' its tunnel is already connected.
        Assert.That(f.niNotify.Visible And Not Shown())
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("Yes"))
        Assert.That(f.niNotify.BalloonTipText, [Is].EqualTo("All tunnels have been connected."))
        ' Reset kills the plink that connect-all started.
        Reset()
    End Sub

    <Test>
    Public Sub MinimizeToTrayAndBack()
        ' The window id lets xdotool minimize the window through the window manager, as a user
        ' would.
        Dim id As String = Xdo("search --name ""EasyTunnel - QuanoRo""").Trim()
        ' There are three ways back from the tray: the tray menu item, a left click on the icon,
        ' and a click on the balloon.
        Dim ways As New Dictionary(Of String, Action) From {
            {"Open application", Sub() f.ToolStripMenuItem2.PerformClick()},
            {"icon click", Sub() Raise(f.niNotify, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))},
            {"balloon click", Sub() Raise(f.niNotify, "OnBalloonTipClicked", EventArgs.Empty)}}
        For Each way In ways
            Xdo("windowminimize " & id)
            ' Minimizing must hide the form and show the tray icon; each way back must undo both
            ' and restore the Normal state with the menu bar visible.
            Assert.That(WaitFor(Function() f.niNotify.Visible And Not Shown(), 5), "not in the tray")
            way.Value.Invoke()
            Assert.That(WaitFor(Function() Shown() And Not f.niNotify.Visible And f.WindowState = FormWindowState.Normal, 5), way.Key)
            Assert.That(f.Visible And f.msMenu.Visible, way.Key & ": the form or its menu bar is hidden")
        Next
        ' With settings unchanged, exiting asks only one question, and No keeps the window open.
        blnSettingsChanged = False
        Answer(DialogResult.No)
        f.ToolStripMenuItem9.PerformClick()
        Assert.That(Messages.Single(), Does.StartWith("Are you sure you want to exit ?"))
        Assert.That(f.IsDisposed, [Is].False)
    End Sub

    <Test>
    Public Sub QuitAsksAndCancelOrNoStays()
        ' With changed settings, a save question comes first, and Cancel stops the quit; with
        ' unchanged settings, only the exit question comes, and No stays.
        blnSettingsChanged = True
        Answer(DialogResult.Cancel)
        f.QuitClosesAllConnectionsToolStripMenuItem1.PerformClick()
        blnSettingsChanged = False
        Answer(DialogResult.No)
        f.QuitClosesAllConnectionsToolStripMenuItem1.PerformClick()
        Assert.That(Messages(0), Does.StartWith("Settings have changed, do you want to save them"))
        Assert.That(Messages(1), Does.StartWith("Are you sure you want to exit ?"))
        Assert.That(f.IsDisposed, [Is].False)
    End Sub

    ' The real program: an option changed, then the window's close button
    <TestCase("Return", True), TestCase("Tab Return", False)>
    Public Sub CloseButtonWithChangedSettings(ByVal keys As String, ByVal saves As Boolean)
        ' Setting the default instance to Nothing disposes it; after the Pump, only the real
        ' program's window carries the title that Press and wmctrl search for.
        Global.EasyTunnel.My.MyProject.Forms.frmMain = Nothing
        Pump(500)
        Dim p As Process = RunExe(dir)
        Assert.That(Press("EasyTunnel - QuanoRo", "alt+o", "k"))
        ' wmctrl -c asks the window to close, as its close button does.
        Process.Start("wmctrl", "-c ""EasyTunnel - QuanoRo""").WaitForExit()
        ' Return answers with the focused button, which saves and leads to "Save complete"; Tab
        ' moves to the next button, and the program then ends without writing settings.enc.
        Assert.That(Press("Settings changed", keys.Split(" "c)), "no question")
        If saves Then Assert.That(Press("Save complete", "Return"))
        Assert.That(p.WaitForExit(20000), "the program did not end")
        Assert.That(File.Exists(Path.Combine(dir, "settings.enc")), [Is].EqualTo(saves))
    End Sub
End Class
