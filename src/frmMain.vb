Imports System.Text
Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Public Class frmMain

#Region "Designer and Form Declarations and properties"
    ''' <summary>
    ''' Set to True by btnEdit_Click and btnCopy_Click and cleared by ExitEditMode. While True,
    ''' UpdateButtonStatus keeps Add and Remove enabled and Edit and Copy disabled, whatever row is
    ''' selected.
    ''' </summary>
    Private IsEditMode As Boolean = False
    ''' <summary>
    ''' One Process object is shared by every ConnectTunnel call. Its StartInfo is rewritten before
    ''' each start, and only the resulting Id is kept, in the row's SubItems(3).Tag.
    ''' </summary>
    Private prcProcess As New Process
    Private respond As Boolean = False
    ''' <summary>
    ''' The colour that ExitEditMode and btnAdd_Click give back to the input boxes after
    ''' EnterEditMode painted them yellow.
    ''' </summary>
    Private clrFieldBackColor As System.Drawing.Color
    Private clrButtonBackColor As System.Drawing.Color
    ''' <summary>
    ''' Index of the row chosen for editing or copying. It is captured before the row is deselected,
    ''' so that Save in btnAdd_Click can remove the original row. lvList is disabled during editing,
    ''' so the index stays valid until then.
    ''' </summary>
    Private intSelectedEdition As Integer = 0
    ''' <summary>
    ''' True only while edit mode was entered through Copy. Save then adds a new row and keeps the
    ''' original. ExitEditMode resets it to False.
    ''' </summary>
    Private mblnCopy As Boolean = False
    ''' <summary>
    ''' A single counter shared by all rows, not one per tunnel. Manual connect, manual disconnect,
    ''' double-click and connect-all reset it to 0. The timer increments it on each lost connection
    ''' but stops at intMax + 1.
    ''' </summary>
    Private intAt As Integer = 0        'Connection attempts for re-connect
    Private intMax As Integer = 3       'Connection maximum for re-connect
    Private AllConnected As Boolean = False 'Some tunnels may already be connected
    ''' <summary>
    ''' Also set by both quit menu items. When it is False, frmMain_FormClosing skips every prompt,
    ''' disconnects everything and ends the process.
    ''' </summary>
    Private closedViaControlBox As Boolean = False  'Will determine behaviour if closed 
    'upon shutdown/logoff better debugging
    Private IsRestoring As Boolean = False  'Coming back from the tray: Resize must not hide the form again
#End Region

#Region "Events (Form, runtime)"

#Region "Catch form close via control box in WndProc"
    ''' <summary>
    ''' Runs on every window message: it only records a close that came from the system menu or the
    ''' title-bar close button, then always hands the message on, so the form still closes normally.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The values are the Win32 system-command message and its close command. Any other close,
        ' such as a session ending or a call to Close from code, leaves the flag False unless a
        ' quit menu item set it first.
        If (m.Msg = &H112) And (m.WParam.ToInt32() = &HF060) Then
            closedViaControlBox = True
        End If
        ' Skipping the base call would swallow every message and the window would stop responding,
        ' including to the close command recorded above.
        MyBase.WndProc(m)
    End Sub
#End Region

#Region "Form Closing"
    ''' <summary>
    ''' Handles three cases. A close not from the control box or a quit item ends at once. If
    ''' settings changed and saving is allowed, a Yes/No/Cancel save prompt decides the outcome.
    ''' Otherwise a plain exit confirmation runs and then kills the tunnel processes.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim t As Integer
        Dim a As Integer

        'Fix for shutdown-generated hang
        If closedViaControlBox = False Then
            ' The balloon is shown only when tray mode is on and the window is minimized, because
            ' only then is the tray icon the visible part of the program.
            If cbMinimize.Checked And Me.WindowState = FormWindowState.Minimized Then
                niNotify.BalloonTipText = "Computer is shutting down, closing all tunnels and EasyTunnel !"
                niNotify.BalloonTipTitle = "EasyTunnel"
                niNotify.ShowBalloonTip(5000)
            End If
            ' The disconnect-all handler runs synchronously before End. End then stops the process
            ' immediately, without raising any more closing events or showing the prompts further
            ' down.
            DisconnectAllTunnelsToolStripMenuItem.PerformClick()
            End
        End If

        ' mblnPermissionToSave is set in frmMain_Load when the file opens without a password or
        ' when no settings file exists yet. Unsaved changes are therefore offered for saving only
        ' in those cases or after the master password dialog.
        If blnSettingsChanged = True And mblnPermissionToSave = True Then
            Dim answer As DialogResult = MessageBox.Show("Settings have changed, do you want to save them using the current password ?" _
            & vbNewLine & "If you click no and there are connected tunnels, they will be disconnected upon quit.", "Settings changed", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
            If answer = Windows.Forms.DialogResult.Yes Then
                ' Saves with the password and path already in use, then kills every running tunnel
                ' and ends the process. The Yes branch never reaches the exit confirmation below.
                SaveSettingsEncrypted(passToLoad, strPathForNewFile)
                For t = 0 To (lvList.Items.Count - 1)
                    ' SubItems(3).Tag holds the tunnel's process ID. A row that was never
                    ' connected has no Tag, which compares equal to 0 here, as does the "0"
                    ' written on disconnect. So only rows holding a real ID are killed.
                    If Not lvList.Items.Item(t).SubItems(3).Tag = 0 Then
                        Try
                            ' Looks up the process by its stored ID on the local machine. If that
                            ' process has already exited the lookup throws, and the empty Catch
                            ' skips it so the loop carries on with the next row.
                            Dim prcTunnel As Process = Process.GetProcessById(lvList.Items(t).SubItems(3).Tag, My.Computer.Name)
                            prcTunnel.Kill()
                        Catch
                        End Try
                    End If
                Next
                End
            ElseIf answer = Windows.Forms.DialogResult.Cancel Then
                ' Cancel keeps the form open. The Exit Sub also skips the second, generic exit
                ' confirmation.
                e.Cancel = True
                Exit Sub
            Else
                'Do nothing, close and prompt
                For a = 0 To (lvList.Items.Count - 1)
                    ' The No branch is the same kill loop as the Yes branch but saves nothing:
                    ' every stored process ID is killed and the process ends.
                    If Not lvList.Items.Item(a).SubItems(3).Tag = 0 Then
                        Try
                            Dim prcTunnel As Process = Process.GetProcessById(lvList.Items(a).SubItems(3).Tag, My.Computer.Name)
                            prcTunnel.Kill()
                        Catch
                        End Try
                    End If
                Next
                End
            End If
        End If
        ' Reached only when there was nothing to save or saving was not allowed, because both
        ' branches above either cancel or end the process.
        If e.Cancel = True Then
        Else
            Dim ans As DialogResult
            ' The wording depends on whether any row currently shows "Yes" in its connected
            ' column.
            If lvList.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(3).Text = "Yes") Then
                ans = MessageBox.Show("Are you sure you want to exit ? (The connected tunnel(s) will be disconnected.)", "EasyTunnel - Confirm close", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            Else
                ans = MessageBox.Show("Are you sure you want to exit ?", "EasyTunnel - Confirm close", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            End If
            If ans = Windows.Forms.DialogResult.No Then
                e.Cancel = True
            Else
                ' Confirmed exit. The running tunnel processes are killed here and the form then
                ' closes normally, since e.Cancel stays False.
                For t = 0 To (lvList.Items.Count - 1)
                    If Not lvList.Items.Item(t).SubItems(3).Tag = 0 Then
                        Try
                            Dim prcTunnel As Process = Process.GetProcessById(lvList.Items(t).SubItems(3).Tag, My.Computer.Name)
                            prcTunnel.Kill()
                        Catch
                        End Try
                    End If
                Next
            End If
        End If

    End Sub
#End Region

#Region "Form Load"
    ''' <summary>
    ''' Reads a settings file in the older format, where each line is decoded with Crypt, and
    ''' rewrites it in the newer format, where each line goes through EncryptString128Bit keyed with
    ''' the old password. It then deletes the old file and ends the process, so the next start loads
    ''' the new file through frmMain_Load.
    ''' </summary>
    Private Sub ConvertOldSettingsToNew()
        Dim CP128bitKey As String
        Dim n As Integer
        Dim c As Integer
        Dim strLine2, strLine3, strLine4, strLine5, strLine6, strLine7, strLine8, strLine9, strLine10, strLine11 As String
        Dim fs As FileStream
        ' FileMode.Create truncates any existing new-format file before the old file has even been
        ' opened for reading.
        Dim tempFS As New FileStream(strPathForNewFile, FileMode.Create)
        Dim sw As New StreamWriter(tempFS)
        fs = New FileStream(strOldFile, FileMode.Open)
        Dim sr As New StreamReader(fs)
        ' The first decoded line of the old file is its password, and it becomes the key for every
        ' line written below. The literal "defaultpassword" becomes an empty key, which
        ' frmMain_Load later opens without asking for a password.
        CP128bitKey = Crypt(sr.ReadLine) 'Password
        If CP128bitKey = "defaultpassword" Then CP128bitKey = ""
        strLine2 = Crypt(sr.ReadLine)
        strLine3 = Crypt(sr.ReadLine)
        strLine4 = Crypt(sr.ReadLine)
        strLine5 = Crypt(sr.ReadLine)
        strLine6 = Crypt(sr.ReadLine)
        strLine7 = Crypt(sr.ReadLine)
        strLine8 = Crypt(sr.ReadLine)
        strLine9 = Crypt(sr.ReadLine)
        strLine10 = Crypt(sr.ReadLine)
        strLine11 = Crypt(sr.ReadLine)
        ' The count of tunnel records. A non-numeric line makes CType throw.
        c = CType(Crypt(sr.ReadLine), Integer)        'Count of old settings for saving
        ' The bounds are inclusive, so items(c, 7) has c + 1 rows and 8 columns. Only rows 0 to c
        ' - 1 and columns 0 to 6 are filled and written.
        Dim items(c, 7) As String
        ' A count of 0 reads and writes no tunnel records, and the file goes straight on to the
        ' trailing settings.
        If c > 0 Then
            For n = 0 To (c - 1)
                items(n, 0) = Crypt(sr.ReadLine)
                items(n, 1) = Crypt(sr.ReadLine)
                items(n, 2) = Crypt(sr.ReadLine)
                items(n, 3) = Crypt(sr.ReadLine)
                items(n, 4) = Crypt(sr.ReadLine)
                items(n, 5) = Crypt(sr.ReadLine)
                items(n, 6) = Crypt(sr.ReadLine)
            Next
        End If
        Dim autoc As String = "True"
        ' The test uses the running program's version, not the old file's. For example, 1.2 or 2.0
        ' reads one more line as the auto-connect value, while 1.0 or 1.1 keeps "True".
        If My.Application.Info.Version.Major > 1 Or My.Application.Info.Version.Minor > 1 Then
            autoc = Crypt(sr.ReadLine)
        End If
        ' The first line of the new file is the running version as "Major.Minor". frmMain_Load
        ' decrypts this line with an empty key to decide whether a master password is needed.
        sw.WriteLine(EncryptString128Bit(My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine5, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine2, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine3, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine4, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine6, CP128bitKey))
        ' This slot has no counterpart among the old lines, so the constant is written in its
        ' place.
        sw.WriteLine(EncryptString128Bit("8080", CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine7, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine8, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine9, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(strLine11, CP128bitKey))
        ' The count is written through implicit conversion, so a reader sees the same decimal text
        ' that the old file had.
        sw.WriteLine(EncryptString128Bit(c, CP128bitKey))
        If c > 0 Then
            For n = 0 To (c - 1)
                ' Each tunnel keeps its seven fields in their original order. Only the cipher
                ' changes.
                sw.WriteLine(EncryptString128Bit(items(n, 0), CP128bitKey))
                sw.WriteLine(EncryptString128Bit(items(n, 1), CP128bitKey))
                sw.WriteLine(EncryptString128Bit(items(n, 2), CP128bitKey))
                sw.WriteLine(EncryptString128Bit(items(n, 3), CP128bitKey))
                sw.WriteLine(EncryptString128Bit(items(n, 4), CP128bitKey))
                sw.WriteLine(EncryptString128Bit(items(n, 5), CP128bitKey))
                sw.WriteLine(EncryptString128Bit(items(n, 6), CP128bitKey))
            Next
        End If
        sw.WriteLine(EncryptString128Bit(strLine10, CP128bitKey))
        sw.WriteLine(EncryptString128Bit(autoc, CP128bitKey))
        ' Five fixed Boolean lines (False, True, False, False, True) close the file. They supply
        ' values for the settings that follow auto-connect in the new layout.
        sw.WriteLine(EncryptString128Bit(CStr(False), CP128bitKey))
        sw.WriteLine(EncryptString128Bit(CStr(True), CP128bitKey))
        sw.WriteLine(EncryptString128Bit(CStr(False), CP128bitKey))
        sw.WriteLine(EncryptString128Bit(CStr(False), CP128bitKey))
        sw.WriteLine(EncryptString128Bit(CStr(True), CP128bitKey))
        ' Every stream is closed before the delete below, because an open handle on the old file
        ' would make the delete fail.
        sr.Close()
        fs.Close()
        sw.Close()
        tempFS.Close()
        Try
            ' A failed delete only produces a warning. The conversion itself has already been
            ' written.
            My.Computer.FileSystem.DeleteFile(strOldFile)
        Catch
            MessageBox.Show("The old settings file could not be deleted, please delete it yourself. (" & strOldFile & ")", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' The process ends right after this message. The user must start the program again so that
        ' frmMain_Load finds only the new file.
        MessageBox.Show("An older version of the settings file has been found. It has been converted to the new 128-bit encryption, using the same password as you had in the old settings file." & vbNewLine _
        & "The application will now close." & vbNewLine & "Please reopen EasyTunnel so that it can correctly load the settings.", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End
    End Sub
    ''' <summary>
    ''' The startup sequence is: check for the client executable, optionally check for updates,
    ''' convert or load settings, then refresh the menus and buttons from the loaded list. Both the
    ''' conversion and a missing executable end the process before the form is shown.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without the client executable the program ends after the prompt whatever the answer. Yes
        ' only opens the download page first.
        If Not My.Computer.FileSystem.FileExists("plink.exe") Then
            If MessageBox.Show("Please put a valid copy of plink.exe in this program's directory." & vbNewLine _
            & "You can get this at : http://www.chiark.greenend.org.uk/~sgtatham/putty/download.html for free. Do you want to get there now ?", "Missing plink.exe", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then Process.Start("xdg-open", "http://www.chiark.greenend.org.uk/~sgtatham/putty/download.html")
            End
        End If
        If tsmiCheckUpdates.Checked Then CheckForUpdate()
        ' An old-format file takes priority. Its conversion ends the process, so nothing below
        ' runs in that case.
        If My.Computer.FileSystem.FileExists(strOldFile) Then
            ConvertOldSettingsToNew()
        Else
            If My.Computer.FileSystem.FileExists(strPathForNewFile) Then
                Dim fs As New FileStream(strPathForNewFile, FileMode.Open)
                Dim sr As New StreamReader(fs)
                Dim tp As String
                ' Only the version line is read here, decrypted with an empty key. A "wrongPass"
                ' result means the file was written with a master password.
                tp = DecryptString128Bit(sr.ReadLine, "")
                sr.Close()
                fs.Close()
                If tp = "wrongPass" Then
                    ' answer is assigned in this method only on the no-password path. On the
                    ' dialog path, its value after ShowDialog decides whether the settings load.
                    frmMasterPassword.ShowDialog()
                Else
                    mblnPermissionToSave = True
                    passToLoad = ""
                    answer = "OK"
                End If
                If answer = "OK" Then
                    LoadSettingsEncrypted(passToLoad, strPathForNewFile)
                    ' Cleared after loading because changing a check box raises the
                    ' CheckStateChanged handlers below, and each of them marks the settings as
                    ' changed.
                    blnSettingsChanged = False
                End If
            Else
                ' No settings file exists at all, so this is a fresh start with an empty list, and
                ' saving is allowed without a password.
                mblnPermissionToSave = True
                blnSettingsChanged = False
            End If
        End If
        CheckForAllTunnels()
        ' Start-minimized hides the window and shows only the tray icon, as frmMain_Resize does
        ' for a later minimize.
        If cbStartMinimized.Checked Then
            Me.WindowState = FormWindowState.Minimized
            Me.Visible = False
            niNotify.Visible = True
        End If
        ' PerformClick runs the same handler as the menu, including its reset of the reconnect
        ' counter and the success balloon.
        If cbConnectAllOnStartup.Checked Then ConnectAllTunnelsToolStripMenuItem.PerformClick()
        PermissionToSave()
        ClearFields()
        UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Enables the save menu item exactly when mblnPermissionToSave is True.
    ''' </summary>
    Private Sub PermissionToSave()
        If Not mblnPermissionToSave Then
            SaveSettingsToEncryptedFileToolStripMenuItem.Enabled = False
        Else
            SaveSettingsToEncryptedFileToolStripMenuItem.Enabled = True
        End If
    End Sub
#End Region

#Region "Check for updates"
    ''' <summary>
    ''' Show is False for the automatic startup check, which stays silent unless a newer version
    ''' exists. A manual check passes True so that "up to date" and errors are reported too. The
    ''' remote text is expected in "Major.Minor" form.
    ''' </summary>
    Private Sub CheckForUpdate(Optional ByVal Show As Boolean = False)
        Try
            Dim Url As String = "http://www.quanoro.example/latestversion/easytunnel.txt"
            Dim wClient As New WebClient
            Dim CurrentVerMajor As Integer
            Dim CurrentVerMinor As Integer
            Dim LatestVerMajor As Integer
            Dim LatestVerMinor As Integer
            If My.Computer.Network.IsAvailable Then
                ' The ping gives up after 500 ms. If there is no network or the ping fails,
                ' nothing happens, even on a manual check.
                If My.Computer.Network.Ping("www.quanoro.example", 500) = True Then
                    Dim latestReader As New StreamReader(wClient.OpenRead(Url), System.Text.Encoding.Default)
                    Dim latestVerString As String
                    latestVerString = latestReader.ReadToEnd
                    latestReader.Dispose()
                    latestReader = Nothing
                    wClient.Dispose()
                    wClient = Nothing
                    ' Splitting on "." gives the two parts. Text without a dot throws here, and
                    ' the Catch below handles it.
                    LatestVerMajor = CInt(Split(latestVerString, ".")(0))
                    LatestVerMinor = CInt(Split(latestVerString, ".")(1))
                    CurrentVerMajor = My.Application.Info.Version.Major
                    CurrentVerMinor = My.Application.Info.Version.Minor
                    ' Worked example: latest "2.3" against current 2.1 has equal majors and 3 > 1,
                    ' so the download prompt appears. Latest "1.9" against current 2.0 has a lower
                    ' major and is treated as up to date, even though 9 > 0.
                    If LatestVerMajor > CurrentVerMajor Then
                        If MessageBox.Show("A new version of EasyTunnel is available (" & LatestVerMajor & "." & LatestVerMinor & "). Do you want to go to the download page ?", "New version available", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then Process.Start("xdg-open", "http://www.quanoro.example/downloads/")
                    ElseIf LatestVerMinor > CurrentVerMinor And LatestVerMajor = CurrentVerMajor Then
                        If MessageBox.Show("A new version of EasyTunnel is available (" & LatestVerMajor & "." & LatestVerMinor & "). Do you want to go to the download page ?", "New version available", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then Process.Start("xdg-open", "http://www.quanoro.example/downloads/")
                    Else
                        If Show = True Then
                            If MessageBox.Show("You are currently running the latest version of EasyTunnel (" & CurrentVerMajor & "." & CurrentVerMinor & ")." & vbNewLine & "Would you still like to visit the Website to check for news ?", "EasyTunnel", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Process.Start("xdg-open", "http://www.quanoro.example/")
                        End If
                    End If
                End If
            End If
        Catch
            ' Err still holds the exception that was caught, so its Description is the failure
            ' text. It is shown only on a manual check.
            If Show = True Then MessageBox.Show("Error : " & Err.Description, "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
#End Region

    Private Sub CheckForAllTunnels() 'This sub simply checks whether or not there are any connected tunnels,
        'then activates the appropriate menu items or doesn't depending on the condition
        Dim x As Integer
        ' Both actions start disabled, and each row then enables one of them. Rows "Yes" and "No"
        ' enable both, all "Yes" enables only disconnect-all, and all "No" enables only
        ' connect-all.
        If lvList.Items.Count > 0 Then
            ConnectAllTunnelsToolStripMenuItem.Enabled = False
            DisconnectAllTunnelsToolStripMenuItem.Enabled = False
            tsmiConnectAll.Enabled = False
            tsmiDisconnectAll.Enabled = False
            For x = 0 To (lvList.Items.Count - 1)
                If lvList.Items.Item(x).SubItems(3).Text = "Yes" Then
                    DisconnectAllTunnelsToolStripMenuItem.Enabled = True
                    tsmiDisconnectAll.Enabled = True
                Else
                    ConnectAllTunnelsToolStripMenuItem.Enabled = True
                    tsmiConnectAll.Enabled = True
                End If
            Next
        Else
            ConnectAllTunnelsToolStripMenuItem.Enabled = False
            tsmiConnectAll.Enabled = False
            DisconnectAllTunnelsToolStripMenuItem.Enabled = False
            tsmiDisconnectAll.Enabled = False
        End If
    End Sub

#Region "Check for Lost Connections"
    ''' <summary>
    ''' Polls every row marked "Yes". If its process has gone, the row is marked lost and turns
    ''' salmon, and the tick then notifies and/or reconnects depending on the two options. Live rows
    ''' turn green. Reconnecting works through the selection, because ConnectTunnel acts on
    ''' SelectedItems(0).
    ''' </summary>
    Private Sub tmrTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTimer.Tick
        Dim n As Integer
        For n = 0 To (lvList.Items.Count - 1)
            Dim blnMark As Boolean = False
            If lvList.Items(n).SubItems(3).Text = "Yes" Then
                Try
                    ' An exited process, or an ID that no longer exists, which makes
                    ' GetProcessById throw into the Catch, both count as a lost connection.
                    If Not Process.GetProcessById(lvList.Items(n).SubItems(3).Tag, My.Computer.Name).HasExited Then
                        blnMark = True
                    End If
                Catch
                    blnMark = False
                End Try
                If Not blnMark Then
                    lvList.Items.Item(n).BackColor = Color.LightSalmon
                    ' The row is marked disconnected before any reconnect, so ConnectTunnel can
                    ' store the new process ID in place of the dead one.
                    lvList.Items.Item(n).SubItems(3).Tag = "0"
                    lvList.Items.Item(n).SubItems(3).Text = "No"
                    ' With both options off, a lost tunnel only changes colour and state, and no
                    ' message of any kind appears.
                    If cbPopupFailure.Checked Or cbReconnectOnLost.Checked Then
                        If cbReconnectOnLost.Checked Then
                            ' With intMax = 3, the first three losses set intAt to 1, 2 and 3 and
                            ' reconnect. The fourth sets it to 4, which is over the limit. From
                            ' then on intAt stays at 4, so each later loss skips reconnecting
                            ' until a manual action resets the counter.
                            If intAt <= intMax Then intAt = intAt + 1
                            If intAt > intMax Then
                                If Me.WindowState = FormWindowState.Minimized And cbMinimize.Checked Then
                                    niNotify.BalloonTipText = "Connection lost for : <" & lvList.Items(n).SubItems(0).Text & ">. Not attempting any more reconnects..."
                                    niNotify.BalloonTipTitle = "EasyTunnel"
                                    If cbPopupFailure.Checked Then niNotify.ShowBalloonTip(5000)
                                    lvList.Items(n).Selected = True
                                Else
                                    If cbPopupFailure.Checked Then MessageBox.Show("Connection lost for : <" & lvList.Items(n).SubItems(0).Text & ">" & vbNewLine _
                                    & "Not attempting any more reconnects...", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    lvList.Items(n).Selected = True
                                End If
                                ' Leaves the whole tick, so any rows after this one are checked
                                ' only on the next tick.
                                Exit Sub
                            End If
                            If Me.WindowState = FormWindowState.Minimized And cbMinimize.Checked Then
                                niNotify.BalloonTipText = "Connection lost for : <" & lvList.Items(n).SubItems(0).Text & "> - Reconnected on try " & intAt & " of " & intMax & "..."
                                niNotify.BalloonTipTitle = "EasyTunnel"
                                If cbPopupFailure.Checked Then niNotify.ShowBalloonTip(5000)
                                lvList.Items(n).Selected = True
                                ' ConnectTunnel acts on SelectedItems(0), which is why the lost
                                ' row is selected just before the call.
                                ConnectTunnel(False)
                            Else
                                If cbPopupFailure.Checked Then MessageBox.Show("Connection lost for : " & lvList.Items(n).SubItems(0).Text & vbNewLine _
                                & "Attempting reconnect " & intAt & " of " & intMax & "...", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                lvList.Items(n).Selected = True
                                ' In the windowed case the message box is modal, so the reconnect
                                ' starts only after the user dismisses it.
                                ConnectTunnel(False)
                            End If
                        Else
                            If Me.WindowState = FormWindowState.Minimized And cbMinimize.Checked Then
                                niNotify.BalloonTipText = "Connection lost for : <" & lvList.Items(n).SubItems(0).Text & ">"
                                niNotify.BalloonTipTitle = "EasyTunnel"
                                niNotify.ShowBalloonTip(5000)
                            Else
                                MessageBox.Show("Connection lost for : <" & lvList.Items(n).SubItems(0).Text & ">", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If

                Else
                    ' Confirms a live tunnel on every tick. A row becomes green only after its
                    ' first check, not when it connects.
                    lvList.Items(n).BackColor = Color.LightGreen
                End If
            End If
        Next
    End Sub
#End Region

#Region "Minimize to tray"
    ''' <summary>
    ''' Minimizing with tray mode on hides the window and shows the tray icon. IsRestoring prevents
    ''' a hide during a restore, while the window briefly still reports Minimized.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If cbMinimize.Checked Then
            If Me.WindowState = FormWindowState.Minimized And Not IsRestoring Then
                niNotify.Visible = True
                Me.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restore order matters: the flag is set before the form becomes visible, and cleared only
    ''' after WindowState has left Minimized. The intermediate Resize therefore cannot hide the form
    ''' again.
    ''' </summary>
    Private Sub niNotify_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles niNotify.BalloonTipClicked
        With Me
            IsRestoring = True
            .Visible = True
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
            IsRestoring = False
            Me.ShowInTaskbar = True
            niNotify.Visible = False
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Port redirection and a SOCKS proxy are exclusive. Only the inputs of the chosen mode stay
    ''' enabled.
    ''' </summary>
    Private Sub cbRedirection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRedirection.CheckedChanged
        If cbRedirection.Checked Then
            gbRedirect.Enabled = True
            txtSOCKSPort.Enabled = False
        Else
            gbRedirect.Enabled = False
            txtSOCKSPort.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checks the fields in a fixed order: alias, host, user, then local IP when redirecting. It
    ''' focuses the first empty one. In Save mode it first removes the original row, unless copying,
    ''' and leaves edit mode. It then always appends a new row, so an edited tunnel moves to the end
    ''' of the list.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If Not txtConnectionName.Text = "" Then
            If Not txtHost.Text = "" Then
                If Not txtUser.Text = "" Then
                    ' In VB, comparing a string with Nothing also matches the empty string. So a
                    ' password typed without the box ever losing focus is still picked up here.
                    If strConnectPassword = Nothing And (Not txtPass.Text = "") Then
                        strConnectPassword = txtPass.Text
                    End If
                    If cbRedirection.Checked = True And txtLocalIP.Text = "" Then
                        MessageBox.Show("All fields must be filled up to add/save a tunnel (Local IP Address).", "Missing Local IP Address", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtLocalIP.Focus()
                        Exit Sub
                    End If
                    If btnAdd.Text = "Save" Then
                        btnAdd.Text = "Add"
                        btnRemove.Text = "Remove"
                        OptionsToolStripMenuItem.Enabled = True
                        AboutToolStripMenuItem.Enabled = True
                        txtConnectionName.BackColor = clrFieldBackColor
                        txtHost.BackColor = clrFieldBackColor
                        If Not mblnCopy = True Then
                            ' The original row is removed before the replacement is appended. A
                            ' copy skips this step and keeps both rows.
                            lvList.Items.Item(intSelectedEdition).Remove()
                        End If
                        ExitEditMode()
                    End If
                    blnSettingsChanged = True
                    lvList.Items.Add(txtConnectionName.Text)
                    lvList.Items(lvList.Items.Count - 1).SubItems.Add(txtHost.Text)
                    lvList.Items(lvList.Items.Count - 1).SubItems.Add(txtUser.Text)
                    ' Row layout: column 0 is the alias, column 1 the host, and column 2 the user,
                    ' with the password in its Tag. Column 3 is the connected state, with the
                    ' process ID in its Tag. Column 4 is the forwarding spec, with the SSH port in
                    ' its Tag.
                    lvList.Items(lvList.Items.Count - 1).SubItems(2).Tag = strConnectPassword
                    ' A new row is always "No". A copied or edited tunnel therefore starts
                    ' disconnected.
                    lvList.Items(lvList.Items.Count - 1).SubItems.Add("No")
                    If cbRedirection.Checked = True Then
                        ' From port 3390, local IP L and to port 3389 give "3390:L:3389".
                        ' EnterEditMode splits this text on its two colons.
                        lvList.Items(lvList.Items.Count - 1).SubItems.Add(txtFromPort.Text & ":" & txtLocalIP.Text & ":" & txtToPort.Text)
                    Else
                        ' The prefix is exactly 20 characters. ConnectTunnel tests it with
                        ' StartsWith and EnterEditMode cuts it with Substring(20): "SOCKS over
                        ' Proxy on 8080" gives back "8080".
                        lvList.Items(lvList.Items.Count - 1).SubItems.Add("SOCKS over Proxy on " & txtSOCKSPort.Text)
                    End If
                    lvList.Items(lvList.Items.Count - 1).SubItems(4).Tag = txtPort.Text
                    CheckForAllTunnels()
                    UpdateButtonStatus()
                    ClearFields()
                Else
                    MessageBox.Show("All fields must be filled up to add/save a tunnel (User Name).", "Missing User Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtUser.Focus()
                End If
            Else
                MessageBox.Show("All fields must be filled up to add/save a tunnel (Host Name).", "Missing Host Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtHost.Focus()
            End If
        Else
            MessageBox.Show("All fields must be filled up to add/save a tunnel (Alias).", "Missing Alias", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtConnectionName.Focus()
        End If
    End Sub

#Region "Listview handlers, buttons"


    Private Sub lvList_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvList.KeyPress
        If lvList.SelectedItems.Count > 0 Then
            ' Space toggles the first selected row between connect and disconnect through the same
            ' menu handlers.
            If Asc(e.KeyChar) = Keys.Space Then
                If lvList.SelectedItems(0).SubItems(3).Text = "No" Then
                    tsmiConnect.PerformClick()
                Else
                    tsmiDisconnect.PerformClick()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-click does the same toggle directly, only when exactly one row is selected, and
    ''' resets the reconnect counter first.
    ''' </summary>
    Private Sub lvList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvList.MouseDoubleClick
        intAt = 0
        If lvList.SelectedItems.Count = 1 Then
            If lvList.SelectedItems(0).SubItems(3).Text = "Yes" Then
                DisconnectTunnel()
            Else
                ConnectTunnel(False)
            End If
        End If
    End Sub

    Private Sub lvList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvList.SelectedIndexChanged
        UpdateButtonStatus()
    End Sub

    Private Sub UpdateButtonStatus()
        ' Edit mode returns early, so the connect and disconnect items keep whatever state they
        ' had before editing began.
        If IsEditMode Then
            btnAdd.Enabled = True
            btnRemove.Enabled = True
            btnEdit.Enabled = False
            btnCopy.Enabled = False
            EditToolStripMenuItem.Enabled = False
            RemoveToolStripMenuItem.Enabled = False
            CopyToolStripMenuItem.Enabled = False
            Return
        End If

        If lvList.SelectedItems.Count > 0 Then
            If lvList.SelectedItems(0).SubItems(3).Text = "No" Then
                tsmiConnect.Enabled = True
                tsmiDisconnect.Enabled = False
                btnRemove.Enabled = True
                btnEdit.Enabled = True
                btnCopy.Enabled = True
                EditToolStripMenuItem.Enabled = True
                RemoveToolStripMenuItem.Enabled = True
                CopyToolStripMenuItem.Enabled = True
            Else
                tsmiDisconnect.Enabled = True
                tsmiConnect.Enabled = False
                btnRemove.Enabled = True
                btnEdit.Enabled = True
                btnCopy.Enabled = True
                EditToolStripMenuItem.Enabled = True
                RemoveToolStripMenuItem.Enabled = True
                CopyToolStripMenuItem.Enabled = True
            End If
        Else
            tsmiConnect.Enabled = False
            tsmiDisconnect.Enabled = False
            btnRemove.Enabled = False
            btnEdit.Enabled = False
            btnCopy.Enabled = False
            EditToolStripMenuItem.Enabled = False
            RemoveToolStripMenuItem.Enabled = False
            CopyToolStripMenuItem.Enabled = False
        End If
    End Sub
#End Region

    Private Sub btnDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DisconnectTunnel()
    End Sub

    ''' <summary>
    ''' Needs a selected row. On a kill failure the error text is shown and the row keeps "Yes", so
    ''' a dead process is then picked up as lost by the timer.
    ''' </summary>
    Private Sub DisconnectTunnel()
        If lvList.SelectedItems(0).SubItems(3).Text = "Yes" Then
            Try
                Dim prcTunnel As Process = Process.GetProcessById(lvList.SelectedItems(0).SubItems(3).Tag, My.Computer.Name)
                prcTunnel.Kill()
                ' "0" marks the row as having no process. The FormClosing kill loops and the timer
                ' rely on this.
                lvList.SelectedItems(0).SubItems(3).Tag = "0"
                lvList.SelectedItems(0).SubItems(3).Text = "No"
                lvList.SelectedItems(0).BackColor = Color.LightSalmon
                tsmiDisconnect.Enabled = False
            Catch
                MessageBox.Show(Err.Description)
            End Try
        End If
        CheckForAllTunnels()
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Wraps a value in double quotes using the usual Windows argument-splitting rules. Backslashes
    ''' count as escapes only before a quote or the closing quote. Example: a\"b has one backslash
    ''' before the quote, so 1*2+1 = 3 backslashes are written, giving "a\\\"b".
    ''' </summary>
    Private Function QuoteArg(ByVal value As Object) As String
        Dim s As String = CStr(value)
        Dim sb As New StringBuilder("""")
        Dim slashes As Integer = 0
        For Each ch As Char In s
            If ch = "\"c Then
                slashes += 1
            Else
                If ch = """"c Then
                    ' Backslashes that come right before a literal quote are doubled, plus one
                    ' more to escape the quote itself.
                    sb.Append("\"c, slashes * 2 + 1)
                Else
                    ' Backslashes followed by any other character are kept as they are, because
                    ' the splitter reads them literally there.
                    sb.Append("\"c, slashes)
                End If
                sb.Append(ch)
                slashes = 0
            End If
        Next
        ' Trailing backslashes are doubled so the closing quote is not escaped. For example,
        ' C:\dir\ becomes "C:\dir\\". An empty value becomes "", which is still one argument.
        sb.Append("\"c, slashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Starts the client executable for the selected row. Column 4 decides between local forwarding
    ''' with -L and dynamic forwarding with -D. It stores the new process ID and sets the row to
    ''' "Yes", then refreshes the menus and buttons. The two branches differ only in the forwarding
    ''' flag and its argument.
    ''' </summary>
    Private Sub ConnectTunnel(ByVal pop As Boolean)

        ' An ordinal prefix test on the same 20-character text that btnAdd_Click writes for SOCKS
        ' rows.
        If Not lvList.SelectedItems(0).SubItems(4).Text.StartsWith("SOCKS over Proxy on ", StringComparison.Ordinal) Then

            prcProcess.StartInfo.FileName = "plink.exe"
            ' Every row value is quoted through QuoteArg, so spaces or quotes inside a field stay
            ' within one argument.
            prcProcess.StartInfo.Arguments = "-L " & QuoteArg(lvList.SelectedItems(0).SubItems(4).Text) & " -P " & QuoteArg(lvList.SelectedItems(0).SubItems(4).Tag) _
            & " -ssh -N -l " & QuoteArg(lvList.SelectedItems(0).SubItems(2).Text) & " -pw " & QuoteArg(lvList.SelectedItems(0).SubItems(2).Tag) _
            & " " & QuoteArg(lvList.SelectedItems(0).SubItems(1).Text)
            prcProcess.StartInfo.UseShellExecute = False
            prcProcess.StartInfo.CreateNoWindow = True
            ' All three streams must be redirected for the StandardInput, StandardOutput and
            ' StandardError properties used below to be available.
            prcProcess.StartInfo.RedirectStandardInput = True
            prcProcess.StartInfo.RedirectStandardOutput = True
            prcProcess.StartInfo.RedirectStandardError = True
            Dim prcIn As System.IO.StreamWriter
            Dim prcOut As System.IO.StreamReader
            Dim prcErr As System.IO.StreamReader
            Try
                prcProcess.Start()
                prcIn = prcProcess.StandardInput
                prcIn.AutoFlush = True
                prcOut = prcProcess.StandardOutput
                prcErr = prcProcess.StandardError
                ' Writes one "y" line and then closes standard input, so the child sees the end of
                ' input after that line. The output and error readers are closed unread.
                prcIn.Write("y" & System.Environment.NewLine)
                prcIn.Close()
                prcOut.Close()
                prcErr.Close()
                ' The stored ID is what the timer, DisconnectTunnel and FormClosing use to find
                ' the process again.
                lvList.SelectedItems(0).SubItems(3).Tag = prcProcess.Id
                lvList.SelectedItems(0).SubItems(3).Text = "Yes"
            Catch
                ' If the start fails, for example because the executable is missing, the error is
                ' shown and the row stays "No".
                MessageBox.Show("Error : " & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Else
            prcProcess.StartInfo.FileName = "plink.exe"
            ' Substring(20, Length - 20) is the text after the prefix, the same as Substring(20).
            ' For example, "SOCKS over Proxy on 1080" gives "1080".
            prcProcess.StartInfo.Arguments = "-D " & QuoteArg(lvList.SelectedItems(0).SubItems(4).Text.Substring(20, (lvList.SelectedItems(0).SubItems(4).Text.Length - 20))) & " -P " & QuoteArg(lvList.SelectedItems(0).SubItems(4).Tag) _
            & " -ssh -N -l " & QuoteArg(lvList.SelectedItems(0).SubItems(2).Text) & " -pw " & QuoteArg(lvList.SelectedItems(0).SubItems(2).Tag) _
            & " " & QuoteArg(lvList.SelectedItems(0).SubItems(1).Text)
            prcProcess.StartInfo.UseShellExecute = False
            prcProcess.StartInfo.CreateNoWindow = True
            prcProcess.StartInfo.RedirectStandardInput = True
            prcProcess.StartInfo.RedirectStandardOutput = True
            prcProcess.StartInfo.RedirectStandardError = True
            Dim prcIn As System.IO.StreamWriter
            Dim prcOut As System.IO.StreamReader
            Dim prcErr As System.IO.StreamReader
            Try
                prcProcess.Start()
                prcIn = prcProcess.StandardInput
                prcIn.AutoFlush = True
                prcOut = prcProcess.StandardOutput
                prcErr = prcProcess.StandardError
                prcIn.Write("y" & System.Environment.NewLine)
                prcIn.Close()
                prcOut.Close()
                prcErr.Close()
                lvList.SelectedItems(0).SubItems(3).Tag = prcProcess.Id
                lvList.SelectedItems(0).SubItems(3).Text = "Yes"
            Catch
                MessageBox.Show("Error : " & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
        CheckForAllTunnels()
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Shows a balloon only when the success option is on and the window is hidden in the tray. It
    ''' is shown after a connect-all whatever the individual connects did.
    ''' </summary>
    Private Sub PopupAllConnected()
        If cbPopupSuccess.Checked = True Then
            If Me.WindowState = FormWindowState.Minimized And cbMinimize.Checked Then
                niNotify.BalloonTipText = "All tunnels have been connected."
                niNotify.BalloonTipTitle = "EasyTunnel"
                niNotify.ShowBalloonTip(5000)
            End If
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' In edit mode this button reads "Cancel" and drops the edit without touching the list.
        If Me.btnRemove.Text = "Cancel" Then
            ExitEditMode()
            ClearFields()
        Else
            ' The Remove path needs a selected row. UpdateButtonStatus enables this button only
            ' when one exists or during editing.
            If lvList.SelectedItems(0).SubItems(3).Text = "Yes" Then
                If MessageBox.Show("Are you sure you want to remove the connected tunnel named : " & lvList.SelectedItems(0).SubItems(0).Text & " ?" _
                & vbNewLine & "Please note that it will be disconnected on removal.", "Confirm Remove", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Try
                        Dim prcTunnel As Process = Process.GetProcessById(lvList.SelectedItems(0).SubItems(3).Tag, My.Computer.Name)
                        ' A kill failure is ignored because the row is removed either way.
                        prcTunnel.Kill()
                    Catch
                    End Try
                    lvList.SelectedItems(0).Remove()
                    blnSettingsChanged = True
                Else
                    ' Declining deselects the row, and the SelectedIndexChanged handler then
                    ' disables the row buttons.
                    lvList.SelectedItems(0).Selected = False
                End If
            Else
                If MessageBox.Show("Are you sure you want to remove the tunnel named : " & lvList.SelectedItems(0).SubItems(0).Text & " ?", "Confirm Remove", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    lvList.SelectedItems(0).Remove()
                    blnSettingsChanged = True
                Else
                    lvList.SelectedItems(0).Selected = False
                End If
            End If
        End If
        CheckForAllTunnels()
        UpdateButtonStatus()
    End Sub

    Private Sub txtPass_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPass.GotFocus
        ' "<password saved>" is shown in clear text as a placeholder while the real password lives
        ' in strConnectPassword. Focusing the box clears the placeholder so that typing replaces
        ' it.
        If txtPass.Text = "<password saved>" Then
            txtPass.PasswordChar = "*"
            txtPass.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Handles three cases. An unchanged placeholder keeps the stored password. An empty box clears
    ''' the stored password. New text is stored and swapped for the placeholder. Because GotFocus
    ''' empties the placeholder, entering and leaving the box without typing lands in the empty
    ''' case.
    ''' </summary>
    Private Sub txtPass_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPass.LostFocus
        If txtPass.Text = "<password saved>" Then
            txtPass.PasswordChar = Chr(0)
        ElseIf txtPass.Text = "" Then
            strConnectPassword = ""
            txtPass.PasswordChar = "*"
        Else
            strConnectPassword = txtPass.Text
            txtPass.PasswordChar = Chr(0)
            txtPass.Text = "<password saved>"
        End If
    End Sub

    Private Sub AboutThisProgramToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutThisProgramToolStripMenuItem.Click
        frmAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' Setting the flag before Close sends frmMain_FormClosing down its prompting path instead of
    ''' the immediate shutdown path.
    ''' </summary>
    Private Sub QuitClosesAllConnectionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        closedViaControlBox = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each row is selected in turn because ConnectTunnel acts on SelectedItems(0). Rows already
    ''' "Yes" are skipped.
    ''' </summary>
    Private Sub ConnectAllTunnelsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectAllTunnelsToolStripMenuItem.Click
        Dim x As Integer
        intAt = 0
        For x = 0 To (lvList.Items.Count - 1)
            lvList.Items(x).Selected = True
            If lvList.Items(x).SubItems(3).Text = "No" Then
                ConnectTunnel(False)
            End If
        Next
        PopupAllConnected()

    End Sub

    ''' <summary>
    ''' Selects each row in turn for the same reason, and disconnects only rows marked "Yes".
    ''' </summary>
    Private Sub DisconnectAllTunnelsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectAllTunnelsToolStripMenuItem.Click
        Dim x As Integer
        For x = 0 To (lvList.Items.Count - 1)
            lvList.Items(x).Selected = True
            If lvList.Items(x).SubItems(3).Text = "Yes" Then
                DisconnectTunnel()
            End If
        Next
    End Sub

#Region "NotifyIcon Mouseup event"
    Private Sub niNotify_Mouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles niNotify.MouseUp
        ' A left button release on the tray icon restores the window, using the same IsRestoring
        ' guard as the balloon click.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            With Me
                IsRestoring = True
                .Visible = True
                If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
                IsRestoring = False
                Me.ShowInTaskbar = True
                niNotify.Visible = False
            End With
        End If
    End Sub
#End Region

    Private Sub tsmiConnectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiConnectAll.Click
        Dim x As Integer
        intAt = 0
        For x = 0 To (lvList.Items.Count - 1)
            lvList.Items(x).Selected = True
            If lvList.Items(x).SubItems(3).Text = "No" Then
                ConnectTunnel(False)
            End If
        Next
        PopupAllConnected()
    End Sub

    Private Sub tsmiDisconnectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDisconnectAll.Click
        Dim x As Integer
        ' DisconnectTunnel disables this item after each success, so it is enabled again before
        ' the loop.
        tsmiDisconnect.Enabled = True
        For x = 0 To (lvList.Items.Count - 1)
            lvList.Items(x).Selected = True
            If lvList.Items(x).SubItems(3).Text = "Yes" Then
                DisconnectTunnel()
            End If
        Next
    End Sub

    Private Sub txtPort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.GotFocus
        txtPort.SelectAll()
    End Sub

    Private Sub txtPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        ' Only the characters 0 to 9 and Backspace reach the box. Every other key press is
        ' swallowed by setting Handled to True.
        If CStr(e.KeyChar) >= "0" And CStr(e.KeyChar) <= "9" Then
            e.Handled = False
        Else
            If Asc(e.KeyChar) = Keys.Back Then
                e.Handled = False
            Else
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The box is never left empty. Deleting "22" leaves "1" selected, so typing "2" then replaces
    ''' it with "2".
    ''' </summary>
    Private Sub txtPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.TextChanged
        If txtPort.Text = "" Then
            txtPort.Text = "1"
            txtPort.SelectAll()
        End If
    End Sub

    Private Sub txtLocalIP_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLocalIP.GotFocus
        txtLocalIP.SelectAll()
    End Sub

    Private Sub txtLocalIP_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLocalIP.KeyPress
        ' And binds tighter than Or in VB, so this reads as a digit or a dot. A comma is turned
        ' into a dot below instead of being rejected.
        If CStr(e.KeyChar) >= "0" And CStr(e.KeyChar) <= "9" Or CStr(e.KeyChar) = "." Then
            e.Handled = False
        Else
            If Asc(e.KeyChar) = Keys.Back Then
                e.Handled = False
            Else
                If CStr(e.KeyChar) = "," Then
                    e.KeyChar = "."
                    e.Handled = False
                Else
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    Private Sub txtFromPort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFromPort.GotFocus
        txtFromPort.SelectAll()
    End Sub

    Private Sub txtFromPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFromPort.KeyPress
        If CStr(e.KeyChar) >= "0" And CStr(e.KeyChar) <= "9" Then
            e.Handled = False
        Else
            ' Same filter as txtPort: digits and Backspace only.
            If Asc(e.KeyChar) = Keys.Back Then e.Handled = False Else e.Handled = True
        End If
    End Sub

    Private Sub txtToPort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtToPort.GotFocus
        txtToPort.SelectAll()
    End Sub

    Private Sub txtToPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtToPort.KeyPress
        If CStr(e.KeyChar) >= "0" And CStr(e.KeyChar) <= "9" Then
            e.Handled = False
        Else
            If Asc(e.KeyChar) = Keys.Back Then e.Handled = False Else e.Handled = True
        End If
    End Sub

    Private Sub ViewReadmeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewReadmeToolStripMenuItem.Click
        frmReadme.ShowDialog()
    End Sub

    Private Sub tsmiConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiConnect.Click
        intAt = 0
        ConnectTunnel(False)
    End Sub

    Private Sub tsmiDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDisconnect.Click
        intAt = 0
        DisconnectTunnel()
    End Sub

    Private Sub CheckForUpdatesNowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdatesNowToolStripMenuItem.Click
        CheckForUpdate(True)
    End Sub

    Private Sub txtSOCKSPort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSOCKSPort.GotFocus
        txtSOCKSPort.SelectAll()
    End Sub

    Private Sub txtSOCKSPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSOCKSPort.KeyPress
        ' Same digit-and-Backspace filter, written on one line.
        If CStr(e.KeyChar) >= "0" And CStr(e.KeyChar) <= "9" Then e.Handled = False Else If Asc(e.KeyChar) = Keys.Back Then e.Handled = False Else e.Handled = True
    End Sub

    Private Sub txtSOCKSPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSOCKSPort.TextChanged
        ' Same rule as txtPort: an emptied box becomes a selected "1".
        If txtSOCKSPort.Text = "" Then
            txtSOCKSPort.Text = "1"
            txtSOCKSPort.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Starting minimized only takes effect together with tray mode, so its box is enabled only
    ''' while tray mode is checked.
    ''' </summary>
    Private Sub cbMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbMinimize.Click
        blnSettingsChanged = True
        If cbMinimize.Checked Then
            cbStartMinimized.Enabled = True
        Else
            cbStartMinimized.Enabled = False
        End If
    End Sub

    Private Sub SaveSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If passToLoad = "" Then
            If MessageBox.Show("Settings will be saved without a password meaning that EasyTunnel will start and load settings without having to enter a password." & vbNewLine _
            & "Please note that data will be encrypted in 128-bit even if no password is supplied." & vbNewLine _
            & "Do you still want to save settings without a password ?", "EasyTunnel - Save without password ?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        End If
        SaveSettingsEncrypted(passToLoad, strPathForNewFile)
    End Sub

    ''' <summary>
    ''' Each option change marks the settings as unsaved, and frmMain_FormClosing checks this flag.
    ''' </summary>
    Private Sub cbPopupFailure_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbPopupFailure.CheckStateChanged
        blnSettingsChanged = True
    End Sub

    Private Sub cbStartMinimized_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStartMinimized.CheckStateChanged
        blnSettingsChanged = True
    End Sub
    Private Sub cbConnectAllOnStartup_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbConnectAllOnStartup.CheckStateChanged
        blnSettingsChanged = True
    End Sub
    Private Sub cbReconnectOnLost_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbReconnectOnLost.CheckStateChanged
        blnSettingsChanged = True
    End Sub
    Private Sub txtConnectionName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConnectionName.GotFocus
        txtConnectionName.SelectAll()
    End Sub

    Private Sub txtHost_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHost.GotFocus
        txtHost.SelectAll()
    End Sub

    Private Sub txtUser_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.GotFocus
        txtUser.SelectAll()
    End Sub

    Private Sub SaveSettingsNewPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmSetPassword.ShowDialog()
    End Sub

#Region "Edit handlers"
    ''' <summary>
    ''' A connected tunnel must be disconnected before it can be edited. Order matters below: the
    ''' index is captured, and EnterEditMode reads SelectedItems(0), before the row is deselected.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If lvList.SelectedItems(0).SubItems(3).Text = "Yes" Then
            If MessageBox.Show("If you edit this tunnel, it will be disconnected." & vbNewLine & "Do you want to disconnect it to edit it ?", "EasyTunnel - Confirm Disconnect", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                Exit Sub
            Else
                DisconnectTunnel()
            End If
        End If
        IsEditMode = True
        intSelectedEdition = lvList.SelectedItems(0).Index
        EnterEditMode()
        lvList.SelectedItems(0).Selected = False
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Copies the selected row into the input boxes and highlights them yellow. It also locks the
    ''' list and the menus, so only Save or Cancel can end the edit.
    ''' </summary>
    Private Sub EnterEditMode()
        btnAdd.Text = "Save"
        btnRemove.Text = "Cancel"
        btnEdit.Enabled = False
        lvList.Enabled = False
        OptionsToolStripMenuItem.Enabled = False
        AboutToolStripMenuItem.Enabled = False
        FileToolStripMenuItem.Enabled = False
        txtConnectionName.BackColor = Color.Yellow
        txtConnectionName.Text = lvList.SelectedItems(0).SubItems(0).Text
        txtHost.BackColor = Color.Yellow
        txtHost.Text = lvList.SelectedItems(0).SubItems(1).Text
        txtUser.BackColor = Color.Yellow
        txtUser.Text = lvList.SelectedItems(0).SubItems(2).Text
        txtPass.BackColor = Color.Yellow
        ' An empty stored password leaves the box empty and masked. Otherwise the clear-text
        ' placeholder handled by the txtPass focus handlers is shown.
        strConnectPassword = lvList.SelectedItems(0).SubItems(2).Tag
        If Not strConnectPassword = "" Then
            txtPass.Text = "<password saved>"
            txtPass.PasswordChar = Chr(0)
        Else
            txtPass.Text = ""
            txtPass.PasswordChar = "*"
        End If
        txtPort.BackColor = Color.Yellow
        txtPort.Text = lvList.SelectedItems(0).SubItems(4).Tag
        txtSOCKSPort.BackColor = Color.Yellow
        txtLocalIP.BackColor = Color.Yellow
        txtFromPort.BackColor = Color.Yellow
        txtToPort.BackColor = Color.Yellow

        ' Setting cbRedirection raises its CheckedChanged handler, which switches which input
        ' group is enabled.
        If lvList.SelectedItems(0).SubItems(4).Text.Substring(0, 5) = "SOCKS" Then
            cbRedirection.Checked = False
            txtSOCKSPort.Text = lvList.SelectedItems(0).SubItems(4).Text.Substring(20)
        Else
            cbRedirection.Checked = True
            Dim x As String = lvList.SelectedItems(0).SubItems(4).Text
            ' For "3390:L:3389", colon is 4 and colon2 is 6. Mid is 1-based, so Mid(x, 1, 4) is
            ' "3390", Mid(x, 6, 1) is "L" and Mid(x, 8) is "3389".
            Dim colon As Integer = x.IndexOf(":")
            Dim colon2 As Integer = x.IndexOf(":", colon + 1)
            txtFromPort.Text = Mid(x, 1, colon)
            txtLocalIP.Text = Mid(x, colon + 2, colon2 - colon - 1)
            txtToPort.Text = Mid(x, colon2 + 2)
        End If
    End Sub

    ''' <summary>
    ''' Undoes EnterEditMode, and also clears the copy flag so the next Save is treated as a normal
    ''' edit.
    ''' </summary>
    Private Sub ExitEditMode()
        mblnCopy = False
        btnAdd.Text = "Add"
        btnRemove.Text = "Remove"
        OptionsToolStripMenuItem.Enabled = True
        AboutToolStripMenuItem.Enabled = True
        FileToolStripMenuItem.Enabled = True
        txtConnectionName.BackColor = clrFieldBackColor
        txtHost.BackColor = clrFieldBackColor
        txtUser.BackColor = clrFieldBackColor
        txtPass.BackColor = clrFieldBackColor
        txtPort.BackColor = clrFieldBackColor
        txtSOCKSPort.BackColor = clrFieldBackColor
        txtLocalIP.BackColor = clrFieldBackColor
        txtFromPort.BackColor = clrFieldBackColor
        txtToPort.BackColor = clrFieldBackColor
        lvList.Enabled = True
        IsEditMode = False
    End Sub

#Region "Clear Fields"
    ''' <summary>
    ''' The port boxes keep their values. Unchecking redirection switches the inputs back to SOCKS
    ''' mode.
    ''' </summary>
    Private Sub ClearFields()
        txtConnectionName.Text = ""
        txtHost.Text = ""
        txtUser.Text = ""
        txtPass.Text = ""
        strConnectPassword = ""
        cbRedirection.Checked = False
    End Sub
#End Region

    ''' <summary>
    ''' The same as Edit except that the row stays connected and mblnCopy is set, so Save adds a new
    ''' row and keeps the original.
    ''' </summary>
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        If lvList.SelectedItems(0).SubItems(3).Text = "Yes" Then MessageBox.Show("This tunnel is connected. You may still copy it, but the copied one will not be connected when saved.", "EasyTunnel", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        mblnCopy = True
        IsEditMode = True
        intSelectedEdition = lvList.SelectedItems(0).Index
        EnterEditMode()
        lvList.SelectedItems(0).Selected = False
        UpdateButtonStatus()
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        ' Routed through the button so that the same prompts and edit-mode steps apply.
        btnEdit.PerformClick()
    End Sub

    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem.Click
        btnRemove.PerformClick()
    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        btnCopy.PerformClick()
    End Sub
#End Region

    ''' <summary>
    ''' Quitting from the tray goes through the main quit item, which sets the control-box flag so
    ''' the closing prompts run.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        'Quit via tray menu
        QuitClosesAllConnectionsToolStripMenuItem1.PerformClick()
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        'Open program via tray menu
        With Me
            ' The same restore sequence as the other tray handlers, with the flag held during the
            ' change of WindowState.
            IsRestoring = True
            .Visible = True
            If Me.WindowState = FormWindowState.Minimized Then .WindowState = FormWindowState.Normal
            IsRestoring = False
            niNotify.Visible = False
        End With
    End Sub

    Private Sub lnklblSite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblSite.LinkClicked
        Process.Start("xdg-open", "http://www.quanoro.example")
    End Sub

    Private Sub tsmiCheckUpdates_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiCheckUpdates.CheckStateChanged
        blnSettingsChanged = True
    End Sub

    ''' <summary>
    ''' Fills in a redirect preset. The local IP is filled only when the box is empty, and focus
    ''' moves to the host, which is still needed.
    ''' </summary>
    Private Sub RemoteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoteToolStripMenuItem.Click
        cbRedirection.Checked = True
        txtFromPort.Text = "3390"
        txtToPort.Text = "3389"
        If txtLocalIP.Text = "" Then txtLocalIP.Text = "192.168.1.100"
        txtConnectionName.Text = "Remote Desktop"
        txtHost.Focus()
    End Sub

    Private Sub VNCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VNCToolStripMenuItem.Click
        cbRedirection.Checked = True
        txtFromPort.Text = "5900"
        txtToPort.Text = "5900"
        If txtLocalIP.Text = "" Then txtLocalIP.Text = "192.168.1.100"
        txtConnectionName.Text = "VNC"
        txtHost.Focus()
    End Sub

    ''' <summary>
    ''' Switches to SOCKS mode with port 8080 and leaves the host for the user to enter.
    ''' </summary>
    Private Sub SOCKSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SOCKSToolStripMenuItem.Click
        cbRedirection.Checked = False
        txtSOCKSPort.Text = "8080"
        txtConnectionName.Text = "SOCKS over Proxy"
        txtHost.Focus()
    End Sub

    Private Sub cbPopupSuccess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbPopupSuccess.Click
        blnSettingsChanged = True
    End Sub

    Private Sub niNotify_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles niNotify.MouseDoubleClick

    End Sub

    ''' <summary>
    ''' An empty passToLoad means no master password is set, so the user must confirm before the
    ''' file is written.
    ''' </summary>
    Private Sub SaveSettingsToEncryptedFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSettingsToEncryptedFileToolStripMenuItem.Click
        If passToLoad = "" Then
            If MessageBox.Show("You have not set the master password, meaning that EasyTunnel will start and load settings without having to enter a password." & vbNewLine _
            & "Please note that data will be encrypted in 128-bit even if no password is supplied." & vbNewLine _
            & "Do you still want to save settings without a password ?", "EasyTunnel - Save without password ?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        End If
        SaveSettingsEncrypted(passToLoad, strPathForNewFile)
    End Sub

    Private Sub SetPasswordToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub SetMasterPasswordToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetMasterPasswordToolStripMenuItem.Click
        frmSetPassword.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same as the other quit item: the flag is set, then Close runs frmMain_FormClosing's prompts.
    ''' </summary>
    Private Sub QuitClosesAllConnectionsToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuitClosesAllConnectionsToolStripMenuItem1.Click
        closedViaControlBox = True
        Me.Close()
    End Sub
#End Region
End Class
