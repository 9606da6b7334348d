Imports System.IO

' Check for updates and the site link, with the stand-in web site
' (stubs/update-site.sh) and the stand-in browser (stubs/xdg-open, on PATH).
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class UpdateTests
    Private site As String
    Private server As Process
    ''' <summary>
    ''' Lines the server writes to stderr; the handler appends from another thread, so every read
    ''' and write takes a lock on this builder.
    ''' </summary>
    Private ReadOnly requests As New Text.StringBuilder

    <OneTimeSetUp>
    Public Sub StartSite()
        ' A unique folder per run keeps the served files of separate runs apart.
        site = Path.Combine(Path.GetTempPath(), "easytunnel-site-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(site, "latestversion"))
        Directory.CreateDirectory(Path.Combine(site, "downloads"))
        ' The script path is resolved four levels above BinDir, so it does not depend on the
        ' current directory.
        Dim script As String = Path.GetFullPath(Path.Combine(BinDir, "..", "..", "..", "..", "stubs", "update-site.sh"))
        ' Stderr is redirected so each request the server logs can be captured, and the site
        ' folder is passed as the script's argument.
        server = Process.Start(New ProcessStartInfo("bash", script & " " & site) With {.UseShellExecute = False, .RedirectStandardError = True})
        AddHandler server.ErrorDataReceived, Sub(o, e)
                                                 SyncLock requests
                                                     requests.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        ' Reading must start after the handler is attached, or no ErrorDataReceived events are
        ' raised.
        server.BeginErrorReadLine()
        ' Retries a TCP connect to port 80 through WaitFor with a limit of 10, so no test runs
        ' before the server accepts connections.
        WaitFor(Function()
                    Try
                        Using c As New Net.Sockets.TcpClient("127.0.0.1", 80)
                        End Using
                        Return True
                    Catch
                        Return False
                    End Try
                End Function, 10)
    End Sub

    <OneTimeTearDown>
    Public Sub StopSite()
        server.Kill()
    End Sub

    <SetUp>
    Public Sub Clean()
        Reset()
        SyncLock requests
            ' Clearing here means Fetched sees only requests made during the current test.
            requests.Clear()
        End SyncLock
    End Sub

    Private Sub Latest(ByVal version As String)
        File.WriteAllText(Path.Combine(site, "latestversion", "easytunnel.txt"), version)
    End Sub

    ' Whether the stand-in browser fetched this page of the site
    Private Function Fetched(ByVal page As String) As Boolean
        Return WaitFor(Function()
                           SyncLock requests
                               ' The request line is matched with its quote and trailing space, so
                               ' page "/" matches "GET / HTTP but not "GET /downloads/ HTTP.
                               Return requests.ToString().Contains("""GET " & page & " HTTP")
                           End SyncLock
                       End Function, 10)
    End Function

    <TestCase("1.1", "A new version of EasyTunnel is available (1.1).", "/downloads/"),
     TestCase("1.0", "You are currently running the latest version of EasyTunnel (1.0).", "/")>
    Public Sub CheckNowAnsweredYesOpensItsPage(ByVal version As String, ByVal says As String, ByVal page As String)
        Dim f As frmMain = Main()
        Latest(version)
        ' The answer is set before the click that raises the message.
        Answer(DialogResult.Yes)
        f.CheckForUpdatesNowToolStripMenuItem.PerformClick()
        ' Single fails if no message, or more than one, was shown.
        Assert.That(Messages.Single(), Does.StartWith(says))
        Assert.That(Fetched(page), "the page was not opened")
    End Sub

    <Test>
    Public Sub StartChecksForUpdates()
        Latest("2.0")
        NewFolder()
        Answer(DialogResult.No)
        Start()
        Assert.That(Messages.Single(), Does.StartWith("A new version of EasyTunnel is available (2.0)."))
    End Sub

    <Test>
    Public Sub WebsiteLinkOpensTheSite()
        Dim f As frmMain = Main()
        ' Invokes the protected OnLinkClicked with the label's first link, as a user click would.
        Raise(f.lnklblSite, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(f.lnklblSite.Links(0)))
        Assert.That(Fetched("/"), "the website was not opened")
    End Sub
End Class
