Imports System.IO
Imports System.Reflection

' Drives the program's own default instance of frmMain (the one modVarFunc uses) in this
' process, answers its dialogs, and runs the real EasyTunnel.exe where a path ends in End.
Module Ui
    Public ReadOnly BinDir As String = Path.GetDirectoryName(GetType(Ui).Assembly.Location)
    Public Messages As New List(Of String)
    Public ExeOutput As New Text.StringBuilder
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private WithEvents tmrAnswer As New Timer With {.Interval = 50}

    ' A new empty folder with plink.exe, made the current one: the program's own folder
    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "easytunnel-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(BinDir, "plink.exe"), Path.Combine(dir, "plink.exe"))
        Environment.CurrentDirectory = dir
        Return dir
    End Function

    ' Opens the main window anew in the current folder, as the program's start does
    Public Function Start() As frmMain
        EndTunnels()
        Global.EasyTunnel.My.MyProject.Forms.frmMain = Nothing
        modVarFunc.answer = "" : passToLoad = ""
        mblnPermissionToSave = False : blnSettingsChanged = False
        Global.EasyTunnel.My.MyProject.Forms.frmMain.Show()
        Pump(300)
        Return Global.EasyTunnel.My.MyProject.Forms.frmMain
    End Function

    ' The main window, opened once in a folder of its own if no test opened it yet
    Public Function Main() As frmMain
        If Not Global.EasyTunnel.My.MyProject.Forms.frmMain.Visible Then
            NewFolder()
            Start()
        End If
        Return Global.EasyTunnel.My.MyProject.Forms.frmMain
    End Function

    ' Ends every tunnel's plink and empties the list and the answers, so that the next test starts clean
    Public Sub Reset()
        EndTunnels()
        steps.Clear()
        Messages.Clear()
    End Sub

    Private Sub EndTunnels()
        Dim f As frmMain = Global.EasyTunnel.My.MyProject.Forms.frmMain
        For Each item As ListViewItem In f.lvList.Items
            If item.SubItems(3).Text = "Yes" Then
                Try
                    Process.GetProcessById(CInt(item.SubItems(3).Tag)).Kill()
                Catch
                End Try
            End If
        Next
        f.lvList.Items.Clear()
    End Sub

    ' Fills the fields as a user types them; ip empty means a SOCKS tunnel on port
    Public Sub Fill(ByVal name As String, ByVal host As String, ByVal user As String, ByVal pass As String, ByVal ip As String, ByVal ParamArray ports() As String)
        Dim f As frmMain = Global.EasyTunnel.My.MyProject.Forms.frmMain
        f.txtConnectionName.Text = name
        f.txtHost.Text = host
        f.txtUser.Text = user
        f.txtPass.Focus()
        f.txtPass.Text = pass
        f.txtPort.Focus()
        f.cbRedirection.Checked = ip <> ""
        If ip = "" Then
            f.txtSOCKSPort.Text = ports(0)
        Else
            f.txtFromPort.Text = ports(0)
            f.txtLocalIP.Text = ip
            f.txtToPort.Text = ports(1)
        End If
        Pump(50)
    End Sub

    ' A row of the main window's list: its texts, joined with |
    Public Function Row(ByVal i As Integer) As String
        Return String.Join("|", Global.EasyTunnel.My.MyProject.Forms.frmMain.lvList.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
    End Function

    Public Sub SelectRow(ByVal i As Integer)
        Global.EasyTunnel.My.MyProject.Forms.frmMain.lvList.Items(i).Selected = True
        Pump(50)
    End Sub

    ' Answers the message boxes that come next, in this order; their texts go to Messages
    Public Sub Answer(ParamArray results() As DialogResult)
        For Each r As DialogResult In results
            Dim result As DialogResult = r
            Expect("MessageBoxForm", Sub(f) f.DialogResult = result)
        Next
    End Sub

    ' Runs act on the next form of this type name that opens
    Public Sub Expect(ByVal typeName As String, ByVal act As Action(Of Form))
        steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(typeName, act))
        tmrAnswer.Start()
    End Sub

    Public Function Pending() As Integer
        Return steps.Count
    End Function

    Private Sub tmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnswer.Tick
        If steps.Count = 0 Then tmrAnswer.Stop() : Return
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Visible AndAlso f.GetType().Name = steps.Peek().Key Then
                Dim act As Action(Of Form) = steps.Dequeue().Value
                f.Owner = Nothing ' else Mono's finalizer of the dialog lays out a main window that may be gone, and crashes
                If f.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                End If
                act(f)
                Return
            End If
        Next
    End Sub

    ' Whether the main window is on the screen: under Mono, Form.Visible can lag behind
    Public Function Shown() As Boolean
        Return Xdo("search --onlyvisible --name ""EasyTunnel - QuanoRo""").Trim() <> ""
    End Function

    ' Lets the forms and their timers run for ms milliseconds
    Public Sub Pump(ByVal ms As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Lets the forms run until cond holds; False after seconds without it
    Public Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal seconds As Integer = 15) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until cond()
            If Date.Now > until Then Return False
            Pump(50)
        Loop
        Return True
    End Function

    ' Raises one of a component's own protected or private On... events, as its window would
    Public Sub Raise(ByVal target As Object, ByVal onMethod As String, ByVal args As EventArgs)
        target.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public, Nothing, {args.GetType()}, Nothing).Invoke(target, {args})
    End Sub

    ' Starts the real EasyTunnel.exe from folder dir, as a user starts it there
    Public Function RunExe(ByVal dir As String) As Process
        For Each name As String In Directory.GetFiles(BinDir)
            Dim file As String = Path.GetFileName(name)
            If (file.EndsWith(".dll") AndAlso Not file.StartsWith("nunit")) OrElse file.StartsWith("EasyTunnel.exe") OrElse file = "Readme.txt" Then
                IO.File.Copy(name, Path.Combine(dir, file), True)
            End If
        Next
        Dim psi As New ProcessStartInfo("mono", "EasyTunnel.exe") With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim p As Process = Process.Start(psi)
        ExeOutput.Clear()
        AddHandler p.OutputDataReceived, Sub(o, ev)
                                             SyncLock ExeOutput
                                                 ExeOutput.AppendLine(ev.Data)
                                             End SyncLock
                                         End Sub
        p.BeginOutputReadLine()
        Return p
    End Function

    ' Waits for a window of the real program whose title matches, then presses keys in it
    Public Function Press(ByVal title As String, ByVal ParamArray keys() As String) As Boolean
        Dim until As Date = Date.Now.AddSeconds(30)
        Dim id As String = ""
        Do While id = "" And Date.Now < until
            id = Xdo("search --onlyvisible --name """ & title & """").Split(ControlChars.Lf)(0).Trim()
            If id = "" Then Threading.Thread.Sleep(200)
        Loop
        If id = "" Then Return False
        Threading.Thread.Sleep(1000)
        Xdo("windowactivate --sync " & id)
        For Each k As String In keys
            Xdo("key --clearmodifiers " & k)
            Threading.Thread.Sleep(500)
        Next
        Return True
    End Function

    Public Function Xdo(ByVal args As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return text
    End Function
End Module
