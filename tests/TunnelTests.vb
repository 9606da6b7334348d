Imports System.Net
Imports System.Net.Sockets

' Tunnels through plink.exe and the stand-in SSH server (127.0.0.1:2222).
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class TunnelTests
    Private f As frmMain
    ''' <summary>
    ''' Acts as the far end of every redirection: tunnels point at its port, and Carries accepts the
    ''' forwarded connection from it.
    ''' </summary>
    Private listener As TcpListener

    <SetUp>
    Public Sub OpenClean()
        f = Main()
        Reset()
        ' Failure popups are on and reconnect is off unless a test switches them.
        f.cbPopupFailure.Checked = True
        f.cbReconnectOnLost.Checked = False
        ' Port 0 lets the system choose a free loopback port, which is read back later from
        ' LocalEndpoint.
        listener = New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
    End Sub

    <TearDown>
    Public Sub StopListener()
        listener.Stop()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        ' Binds port 0, reads the port the system chose, then releases it so a tunnel can bind it.
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ' Adds a tunnel to the stand-in SSH server; socks: a SOCKS one, else one to the listener. Returns its local port
    Private Function AddTunnel(ByVal name As String, Optional ByVal socks As Boolean = False, Optional ByVal pass As String = "tunnel") As Integer
        Dim port As Integer = FreePort()
        If socks Then
            ' Fill gets the Integer ports as strings: a SOCKS tunnel takes one local port, and a
            ' redirection takes a local port plus the listener's port.
            Fill(name, "127.0.0.1", "tunnel", pass, "", port)
        Else
            Fill(name, "127.0.0.1", "tunnel", pass, "127.0.0.1", port, CType(listener.LocalEndpoint, IPEndPoint).Port)
        End If
        f.txtPort.Text = "2222"
        f.btnAdd.PerformClick()
        Return port
    End Function

    Private Function Pid(ByVal i As Integer) As Integer
        ' A connected row keeps its plink process id in the Tag of the status column.
        Return CInt(f.lvList.Items(i).SubItems(3).Tag)
    End Function

    Private Shared Function Alive(ByVal processId As Integer) As Boolean
        Try
            ' GetProcessById throws once the process is gone, and that counts as not alive.
            Return Not Process.GetProcessById(processId).HasExited
        Catch
            Return False
        End Try
    End Function

    ' Sends a line into the stream and has the listener receive it; the stream goes through the tunnel
    Private Function Carries(ByVal connect As Func(Of NetworkStream)) As Boolean
        ' Keeps trying for up to 20 seconds, since plink takes time to log in and open its port;
        ' any failure waits 500 ms and tries again.
        Dim until As Date = Date.Now.AddSeconds(20)
        Do While Date.Now < until
            Try
                Using s As NetworkStream = connect()
                    ' Accepting starts before the write, so the connection that the tunnel opens
                    ' on the far side is caught.
                    Dim accept = listener.AcceptTcpClientAsync()
                    Dim hello As Byte() = Text.Encoding.ASCII.GetBytes("hello" & vbLf)
                    s.Write(hello, 0, hello.Length)
                    ' If nothing arrives within 5 seconds, this attempt is dropped and the loop
                    ' retries.
                    If accept.Wait(5000) Then
                        Using c As TcpClient = accept.Result, r As New IO.StreamReader(c.GetStream())
                            ' Success means that the exact line sent comes out on the listener's
                            ' side.
                            Return r.ReadLine() = "hello"
                        End Using
                    End If
                End Using
            Catch
            End Try
            Pump(500)
        Loop
        Return False
    End Function

    Private Shared Function Local(ByVal port As Integer) As NetworkStream
        Return New TcpClient("127.0.0.1", port).GetStream()
    End Function

    ' A SOCKS5 connection through the proxy on port to the listener
    Private Function Socks(ByVal port As Integer) As NetworkStream
        Dim s As NetworkStream = Local(port)
        Dim target As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' Ten bytes hold the SOCKS5 reply for an IPv4 address.
        Dim reply(9) As Byte
        ' The greeting is version 5, one method, and method 0 for no authentication; the two-byte
        ' reply is read but not checked.
        s.Write({5, 1, 0}, 0, 3)
        s.Read(reply, 0, 2)
        s.Write({5, 1, 0, 1, 127, 0, 0, 1, CByte(target \ 256), CByte(target Mod 256)}, 0, 10)
        s.Read(reply, 0, 10)
        ' Byte 1 of the reply is the status; anything other than 0 throws, so Carries tries again.
        If reply(1) <> 0 Then Throw New IO.IOException("SOCKS refused")
        Return s
    End Function

    <Test>
    Public Sub ConnectPortRedirectionCarriesTraffic()
        Dim port As Integer = AddTunnel("redirect")
        SelectRow(0)
        ' A double click on the selected row connects it.
        Raise(f.lvList, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("Yes"))
        Assert.That(ProcessArgs(Pid(0)), Does.Contain("-L " & port & ":127.0.0.1:"))
        Assert.That(Carries(Function() Local(port)), "no traffic through the tunnel")
        ' The wait lets the form's timers run, so any check for lost tunnels has had its chance at
        ' this live plink.
        Pump(2500)
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("Yes"), "a live tunnel was marked lost")
        Assert.That(f.lvList.Items(0).BackColor, [Is].EqualTo(Color.LightGreen))
    End Sub

    ' The command line of a started plink, once it runs plink itself
    Private Shared Function ProcessArgs(ByVal processId As Integer) As String
        Dim args As String = ""
        WaitFor(Function()
                    ' /proc gives the command line with NUL separators; it is read again until it
                    ' begins with "plink ", since earlier reads may show another command.
                    args = IO.File.ReadAllText("/proc/" & processId & "/cmdline").Replace(ControlChars.NullChar, " ")
                    Return args.StartsWith("plink ")
                End Function, 5)
        Return args
    End Function

    <Test>
    Public Sub ConnectSocksCarriesTraffic()
        Dim port As Integer = AddTunnel("socks", socks:=True)
        SelectRow(0)
        ' Space on the selected row toggles its connection: here it connects, and in
        ' DisconnectEndsPlink it disconnects.
        Raise(f.lvList, "OnKeyPress", New KeyPressEventArgs(" "c))
        ' -D opens the dynamic SOCKS port; -P, -l and -pw give the SSH port, user and password,
        ' and -N starts no remote command.
        Assert.That(ProcessArgs(Pid(0)), Does.Contain("-D " & port & " -P 2222 -ssh -N -l tunnel -pw tunnel 127.0.0.1"))
        Assert.That(Carries(Function() Socks(port)), "no traffic through the SOCKS proxy")
    End Sub

    <Test>
    Public Sub DisconnectEndsPlink()
        AddTunnel("redirect")
        SelectRow(0)
        f.tsmiConnect.PerformClick()
        Dim plink As Integer = Pid(0)
        Assert.That(Alive(plink))
        SelectRow(0)
        Raise(f.lvList, "OnKeyPress", New KeyPressEventArgs(" "c))
        ' The row reads No at once, while the plink process gets up to 5 seconds to end.
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("No"))
        Assert.That(WaitFor(Function() Not Alive(plink), 5), "plink still runs")
    End Sub

    <Test>
    Public Sub ConnectAllAndDisconnectAllFromBothMenus()
        AddTunnel("one")
        AddTunnel("two", socks:=True)
        ' The same check runs through two sets of menu items; each Connect must start two distinct
        ' live plinks, and each Disconnect must end both.
        For Each menu In {New With {.Connect = f.ConnectAllTunnelsToolStripMenuItem, .Disconnect = f.DisconnectAllTunnelsToolStripMenuItem},
                          New With {.Connect = f.tsmiConnectAll, .Disconnect = f.tsmiDisconnectAll}}
            menu.Connect.PerformClick()
            Dim plinks As Integer() = {Pid(0), Pid(1)}
            Assert.That(plinks(0) <> plinks(1) And Alive(plinks(0)) And Alive(plinks(1)), menu.Connect.Name)
            Assert.That(f.lvList.Items(1).SubItems(3).Text, [Is].EqualTo("Yes"))
            menu.Disconnect.PerformClick()
            Assert.That(f.lvList.Items(0).SubItems(3).Text & f.lvList.Items(1).SubItems(3).Text, [Is].EqualTo("NoNo"), menu.Disconnect.Name)
            Assert.That(WaitFor(Function() Not Alive(plinks(0)) And Not Alive(plinks(1)), 5), menu.Disconnect.Name)
        Next
    End Sub

    <Test>
    Public Sub LostConnectionIsMarkedAndSaid()
        AddTunnel("lost")
        SelectRow(0)
        f.tsmiConnect.PerformClick()
        Answer(DialogResult.OK)
        ' Killing plink from outside ends the tunnel as a dropped link would.
        Process.GetProcessById(Pid(0)).Kill()
        ' The queued OK is used only when the box appears, so Pending reaching 0 means the message
        ' was shown.
        Assert.That(WaitFor(Function() Pending() = 0, 10), "no message")
        Assert.That(Messages.Single(), [Is].EqualTo("Connection lost for : <lost>"))
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("No"))
        ' A lost tunnel reads No and turns light salmon.
        Assert.That(f.lvList.Items(0).BackColor, [Is].EqualTo(Color.LightSalmon))
    End Sub

    <Test>
    Public Sub KeepAliveReconnects()
        f.cbReconnectOnLost.Checked = True
        Dim port As Integer = AddTunnel("kept")
        SelectRow(0)
        f.tsmiConnect.PerformClick()
        Dim first As Integer = Pid(0)
        Answer(DialogResult.OK)
        Process.GetProcessById(first).Kill()
        Assert.That(WaitFor(Function() Pending() = 0, 10), "no message")
        ' With reconnect on, the loss brings up attempt 1 of 3; a new plink with a new id must
        ' carry traffic again on the same local port.
        Assert.That(Messages.Single(), Does.Contain("Attempting reconnect 1 of 3"))
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("Yes"))
        Assert.That(Pid(0), [Is].Not.EqualTo(first))
        Assert.That(Carries(Function() Local(port)), "the tunnel did not come back")
    End Sub

    <Test>
    Public Sub KeepAliveWithoutPopupsReconnectsSilently()
        ' With popups off, the reconnect must still happen, with no message box at all.
        f.cbPopupFailure.Checked = False
        f.cbReconnectOnLost.Checked = True
        AddTunnel("kept")
        SelectRow(0)
        f.tsmiConnect.PerformClick()
        Dim first As Integer = Pid(0)
        Process.GetProcessById(first).Kill()
        Assert.That(WaitFor(Function() Pid(0) <> first And Alive(Pid(0)), 10), "no reconnect")
        Assert.That(Messages, [Is].Empty)
    End Sub

    <Test>
    Public Sub KeepAliveGivesUpAfterThreeTries()
        f.cbReconnectOnLost.Checked = True
        ' A wrong password makes every plink fail, so the reconnect attempts run out.
        AddTunnel("refused", pass:="wrong password")
        SelectRow(0)
        f.tsmiConnect.PerformClick()
        ' Four OKs cover the three attempt messages and the final give-up message, all within 60
        ' seconds.
        Answer(DialogResult.OK, DialogResult.OK, DialogResult.OK, DialogResult.OK)
        Assert.That(WaitFor(Function() Pending() = 0, 60), "fewer messages than 3 tries and the last")
        Assert.That(Messages(2), Does.Contain("Attempting reconnect 3 of 3"))
        Assert.That(Messages(3), Does.Contain("Not attempting any more reconnects"))
        ' After giving up, the row must still read No three seconds later.
        Pump(3000)
        Assert.That(f.lvList.Items(0).SubItems(3).Text, [Is].EqualTo("No"))
        AddTunnel("second")
        Answer(DialogResult.OK)
        ' Connect all must restart the count for the failing tunnel, so the next message is
        ' attempt 1 again.
        f.tsmiConnectAll.PerformClick()
        Assert.That(WaitFor(Function() Pending() = 0, 20), "no message after Connect all")
        f.cbReconnectOnLost.Checked = False : f.cbPopupFailure.Checked = False
        Assert.That(Messages(4), Does.Contain("Attempting reconnect 1 of 3"), "Connect all did not start the tries anew")
    End Sub

    <Test>
    Public Sub EditOrRemoveOfAConnectedTunnelEndsItsPlink()
        AddTunnel("edited")
        AddTunnel("removed")
        f.ConnectAllTunnelsToolStripMenuItem.PerformClick()
        Dim plinks As Integer() = {Pid(0), Pid(1)}
        SelectRow(0)
        ' Editing a connected tunnel warns first; Yes disconnects it and enters edit mode, which
        ' the following Remove cancels.
        Answer(DialogResult.Yes)
        f.btnEdit.PerformClick()
        Assert.That(Messages(0), Does.StartWith("If you edit this tunnel, it will be disconnected."))
        Assert.That(f.btnAdd.Text, [Is].EqualTo("Save"))
        f.btnRemove.PerformClick()
        SelectRow(1)
        ' Removing a connected tunnel uses a confirmation text of its own; after Yes one row is
        ' left, and both plinks must end.
        Answer(DialogResult.Yes)
        f.btnRemove.PerformClick()
        Assert.That(Messages(1), Does.StartWith("Are you sure you want to remove the connected tunnel named : removed"))
        Assert.That(f.lvList.Items.Count, [Is].EqualTo(1))
        Assert.That(WaitFor(Function() Not Alive(plinks(0)) And Not Alive(plinks(1)), 5), "plink still runs")
    End Sub

    <Test>
    Public Sub QuitEndsThePlinks()
        AddTunnel("quit")
        SelectRow(0)
        f.tsmiConnect.PerformClick()
        Dim plink As Integer = Pid(0)
        ' With unchanged settings, quitting asks only whether to exit; Yes must close the window
        ' and end plink.
        blnSettingsChanged = False
        Answer(DialogResult.Yes)
        f.QuitClosesAllConnectionsToolStripMenuItem1.PerformClick()
        Assert.That(Messages.Single(), Does.StartWith("Are you sure you want to exit ?"))
        ' The window counts as closed if it is either disposed or hidden.
        Assert.That(f.IsDisposed Or Not f.Visible)
        Assert.That(WaitFor(Function() Not Alive(plink), 5), "plink still runs")
    End Sub
End Class
