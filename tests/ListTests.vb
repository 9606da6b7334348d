' The tunnel list and its fields, through the main window's own controls.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ListTests
    Private f As frmMain

    <SetUp>
    Public Sub OpenClean()
        ' Main opens the window only once per run, so Reset is what gives each test an empty list
        ' and no queued answers.
        f = Main()
        Reset()
    End Sub

    <Test>
    Public Sub AddPortRedirectionAndSocksTunnels()
        ' Fill leaves the password box after typing in it, and leaving the box is what commits
        ' "secret" to this first tunnel.
        Fill("rdp", "host1", "bob", "secret", "10.1.2.3", "3390", "3389")
        f.btnAdd.PerformClick()
        f.txtConnectionName.Text = "web" : f.txtHost.Text = "host3" : f.txtUser.Text = "cy"
        f.btnAdd.PerformClick() ' the password field never entered
        Fill("proxy", "host2", "amy", "", "", "8080")
        f.txtPass.Focus()
        f.txtPass.Text = "other"
        f.btnAdd.PerformClick() ' as Enter does, the focus still in the password field
        ' A row joins alias, host, user, connection state and a description: from:ip:to for a
        ' redirection, or "SOCKS over Proxy on" plus the port otherwise.
        Assert.That(Row(0), [Is].EqualTo("rdp|host1|bob|No|3390:10.1.2.3:3389"))
        Assert.That(Row(2), [Is].EqualTo("proxy|host2|amy|No|SOCKS over Proxy on 8080"))
        ' SubItems(2) is the user column; the password is kept in its Tag, never in any visible
        ' text.
        Assert.That(f.lvList.Items(0).SubItems(2).Tag, [Is].EqualTo("secret"))
        Assert.That(f.lvList.Items(1).SubItems(2).Tag, [Is].Empty, "the last tunnel's password was taken")
        Assert.That(f.lvList.Items(2).SubItems(2).Tag, [Is].EqualTo("other"))
        Assert.That(f.txtConnectionName.Text, [Is].Empty, "fields not cleared")
    End Sub

    <Test>
    Public Sub AddRefusesAnEmptyAliasHostUserOrLocalIP()
        ' Each case blanks one required field; Add must name that field in a single message, focus
        ' it and add nothing.
        Dim cases = {New With {.Empty = f.txtConnectionName, .Says = "(Alias)"}, New With {.Empty = f.txtHost, .Says = "(Host Name)"},
                     New With {.Empty = f.txtUser, .Says = "(User Name)"}, New With {.Empty = f.txtLocalIP, .Says = "(Local IP Address)"}}
        For Each c In cases
            Fill("rdp", "host1", "bob", "pw", "10.1.2.3", "3390", "3389")
            c.Empty.Text = ""
            ' Focus is first put on Add, so a focus that ends on the blank field can only come
            ' from the form.
            f.btnAdd.Focus()
            Messages.Clear()
            ' The queued OK closes the warning box; Pump gives the 50 ms answering timer time to
            ' find it.
            Answer(DialogResult.OK)
            f.btnAdd.PerformClick()
            Pump(100)
            Assert.That(Messages.Single(), Does.Contain(c.Says))
            Assert.That(f.ActiveControl, [Is].SameAs(c.Empty), c.Says)
            Assert.That(f.lvList.Items.Count, [Is].EqualTo(0))
        Next
    End Sub

    <Test>
    Public Sub EditFillsTheFieldsAndSaveReplacesTheTunnel()
        Fill("rdp", "host1", "bob", "pw", "10.1.2.3", "3390", "3389")
        f.btnAdd.PerformClick()
        Fill("proxy", "host2", "amy", "pw2", "", "1080")
        f.btnAdd.PerformClick()
        SelectRow(0)
        f.btnEdit.PerformClick()
        ' Edit shows the stored password only as the "<password saved>" placeholder.
        Assert.That({f.txtConnectionName.Text, f.txtHost.Text, f.txtUser.Text, f.txtPass.Text, f.txtFromPort.Text, f.txtLocalIP.Text, f.txtToPort.Text},
                    [Is].EqualTo({"rdp", "host1", "bob", "<password saved>", "3390", "10.1.2.3", "3389"}))
        Assert.That(f.cbRedirection.Checked And f.txtHost.BackColor = Color.Yellow And f.btnAdd.Text = "Save")
        f.txtHost.Text = "host9"
        ' Save drops the edited row and appends the new one, so the rdp tunnel moves to index 1
        ' with host9 and keeps "pw", although its box showed the placeholder.
        f.btnAdd.PerformClick()
        Assert.That(f.lvList.Items.Count, [Is].EqualTo(2))
        Assert.That(Row(1), [Is].EqualTo("rdp|host9|bob|No|3390:10.1.2.3:3389"))
        Assert.That(f.lvList.Items(1).SubItems(2).Tag, [Is].EqualTo("pw"))

        ' Row 0 is now the proxy tunnel, so Edit unchecks redirection and puts 1080 in the SOCKS
        ' port box.
        SelectRow(0)
        f.EditToolStripMenuItem.PerformClick()
        Assert.That(f.cbRedirection.Checked, [Is].False)
        Assert.That(f.txtSOCKSPort.Text, [Is].EqualTo("1080"))
        f.txtHost.Text = "changed"
        ' In edit mode Remove works as Cancel: the host change is dropped and Add gets its caption
        ' back.
        f.btnRemove.PerformClick()
        Assert.That(Row(0), [Is].EqualTo("proxy|host2|amy|No|SOCKS over Proxy on 1080"), "Cancel changed the tunnel")
        Assert.That(f.btnAdd.Text, [Is].EqualTo("Add"))
    End Sub

    <Test>
    Public Sub CopySavesANewTunnelAndKeepsTheOriginal()
        Fill("rdp", "host1", "bob", "pw", "10.1.2.3", "3390", "3389")
        f.btnAdd.PerformClick()
        SelectRow(0)
        ' Copy fills the fields from the selected row, but the next Add appends, so the original
        ' stays at row 0.
        f.CopyToolStripMenuItem.PerformClick()
        f.txtConnectionName.Text = "rdp2"
        f.btnAdd.PerformClick()
        Assert.That(Row(0), [Is].EqualTo("rdp|host1|bob|No|3390:10.1.2.3:3389"))
        Assert.That(Row(1), [Is].EqualTo("rdp2|host1|bob|No|3390:10.1.2.3:3389"))
    End Sub

    <Test>
    Public Sub RemoveAsksFirst()
        Fill("rdp", "host1", "bob", "pw", "10.1.2.3", "3390", "3389")
        f.btnAdd.PerformClick()
        SelectRow(0)
        ' No to the first confirmation keeps the row; Yes to the second, asked from the context
        ' menu, removes it.
        Answer(DialogResult.No)
        f.btnRemove.PerformClick()
        Assert.That(f.lvList.Items.Count, [Is].EqualTo(1))
        SelectRow(0)
        Answer(DialogResult.Yes)
        f.RemoveToolStripMenuItem.PerformClick()
        Assert.That(f.lvList.Items.Count, [Is].EqualTo(0))
        Assert.That(Messages(0), Does.Contain("remove the tunnel named : rdp"))
    End Sub

    <Test>
    Public Sub AutoFillExamples()
        ' The local IP box is emptied first, so that the Remote example can be seen filling in
        ' 192.168.1.100.
        f.txtLocalIP.Text = ""
        f.RemoteToolStripMenuItem.PerformClick()
        Assert.That({f.txtConnectionName.Text, f.txtFromPort.Text, f.txtLocalIP.Text, f.txtToPort.Text}, [Is].EqualTo({"Remote Desktop", "3390", "192.168.1.100", "3389"}))
        ' VNC fills 5900 on both sides and keeps redirection on; SOCKS turns redirection off and
        ' sets port 8080.
        f.VNCToolStripMenuItem.PerformClick()
        Assert.That({f.txtConnectionName.Text, f.txtFromPort.Text, f.txtToPort.Text}, [Is].EqualTo({"VNC", "5900", "5900"}))
        Assert.That(f.cbRedirection.Checked)
        f.SOCKSToolStripMenuItem.PerformClick()
        Assert.That({f.txtConnectionName.Text, f.txtSOCKSPort.Text}, [Is].EqualTo({"SOCKS over Proxy", "8080"}))
        Assert.That(f.cbRedirection.Checked, [Is].False)
    End Sub

    ' What a key typed in the box leaves: the character it puts in, or Nothing where it is refused
    Private Function Typed(ByVal box As TextBox, ByVal key As Char) As Object
        ' Calls the box's own OnKeyPress; a handler refuses a key by setting Handled, and it may
        ' also swap KeyChar, as the comma below shows.
        Dim e As New KeyPressEventArgs(key)
        Raise(box, "OnKeyPress", e)
        Return If(e.Handled, Nothing, CObj(e.KeyChar))
    End Function

    <Test>
    Public Sub FieldInput()
        ' Every port box must take digits and backspace (character 8) and refuse letters and dots.
        For Each box As TextBox In {f.txtPort, f.txtSOCKSPort, f.txtFromPort, f.txtToPort}
            Assert.That(Typed(box, "7"c), [Is].EqualTo("7"c), box.Name)
            Assert.That(Typed(box, ChrW(8)), [Is].EqualTo(ChrW(8)), box.Name)
            Assert.That(Typed(box, "a"c), [Is].Null, box.Name)
            Assert.That(Typed(box, "."c), [Is].Null, box.Name)
        Next
        ' Clearing a port box puts 1 back into it, so the box never stays empty.
        f.txtPort.Text = ""
        Assert.That(f.txtPort.Text, [Is].EqualTo("1"))
        f.txtSOCKSPort.Text = ""
        Assert.That(f.txtSOCKSPort.Text, [Is].EqualTo("1"))
        ' The local IP box keeps dots, turns a comma into a dot and refuses letters.
        Assert.That(Typed(f.txtLocalIP, "."c), [Is].EqualTo("."c))
        Assert.That(Typed(f.txtLocalIP, ","c), [Is].EqualTo("."c))
        Assert.That(Typed(f.txtLocalIP, "x"c), [Is].Null)

        ' Once focus leaves the password box, its text turns into the placeholder, while the typed
        ' value is still what Add stores.
        Fill("rdp", "host1", "bob", "typed-pw", "10.1.2.3", "3390", "3389")
        Assert.That(f.txtPass.Text, [Is].EqualTo("<password saved>"))
        f.btnAdd.PerformClick()
        Assert.That(f.lvList.Items(0).SubItems(2).Tag, [Is].EqualTo("typed-pw"))
    End Sub
End Class
