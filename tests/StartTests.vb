Imports System.IO

<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class StartTests

    <Test>
    Public Sub MainWindowOpensWithItsMenus()
        Dim f As frmMain = Main()
        Assert.That(f.Visible)
        Assert.That(f.Text, Does.StartWith("EasyTunnel"))
        ' The captions have their & access-key markers removed and are compared in menu order,
        ' including the examples menu.
        Assert.That(f.msMenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text.Replace("&", "")),
                    [Is].EqualTo({"File", "Options", "Help", "Auto-fill (examples)"}))
    End Sub

    ' Yes opens the download page through the stand-in browser (stubs/xdg-open), which prints its address
    <TestCase("n", False), TestCase("Return", True)>
    Public Sub WithoutPlinkItSaysSoOffersTheDownloadPageAndEnds(ByVal key As String, ByVal opens As Boolean)
        Dim dir As String = NewFolder()
        ' NewFolder always copies plink.exe in, so it is deleted here to start the real program
        ' without it.
        File.Delete(Path.Combine(dir, "plink.exe"))
        Dim p As Process = RunExe(dir)
        Assert.That(Press("Missing plink.exe", key), "no message about the missing plink.exe")
        Assert.That(p.WaitForExit(20000), "the program did not end")
        ' ExeOutput gathers the program's standard output, where the address shows up once it is
        ' opened; when nothing should open, a 2-second wait is enough.
        Assert.That(WaitFor(Function() ExeOutput.ToString().Contains("http://www.chiark.greenend.org.uk/~sgtatham/putty/download.html"), If(opens, 10, 2)), [Is].EqualTo(opens))
    End Sub

    <Test>
    Public Sub ViewReadmeShowsTheReadme()
        Dim text As String = ""
        ' Expect catches the modal readme window, keeps its text and closes it, so that
        ' PerformClick can return.
        Expect("frmReadme", Sub(f)
                                text = CType(f, frmReadme).txtReadme.Text
                                f.Close()
                            End Sub)
        Main().ViewReadmeToolStripMenuItem.PerformClick()
        Assert.That(text, Does.Contain("plink.exe"))
    End Sub

    <Test>
    Public Sub AboutShowsTitleAndVersion()
        Dim text As String = ""
        Expect("frmAbout", Sub(f)
                               text = CType(f, frmAbout).lblTitle.Text & " " & CType(f, frmAbout).lblVersion.Text
                               f.Close()
                           End Sub)
        Main().AboutThisProgramToolStripMenuItem.PerformClick()
        ' The expected text repeats frmAbout's Load: the title, a space, then "Version " and the
        ' assembly version.
        Assert.That(text, [Is].EqualTo("EasyTunnel Version " & GetType(frmMain).Assembly.GetName().Version.ToString()))
    End Sub
End Class
