<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.tmrTimer = New System.Windows.Forms.Timer(Me.components)
        Me.niNotify = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiConnectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDisconnectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvList = New System.Windows.Forms.ListView()
        Me.chName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chHost = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chUser = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chOpened = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chInfo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsMenu2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDisconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectAllTunnelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectAllTunnelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPass = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtHost = New System.Windows.Forms.TextBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLocalIP = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFromPort = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtToPort = New System.Windows.Forms.TextBox()
        Me.gbRedirect = New System.Windows.Forms.GroupBox()
        Me.cbRedirection = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtConnectionName = New System.Windows.Forms.TextBox()
        Me.msMenu = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSettingsToEncryptedFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetMasterPasswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.QuitClosesAllConnectionsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbPopupFailure = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbPopupSuccess = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbMinimize = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbStartMinimized = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cbConnectAllOnStartup = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbReconnectOnLost = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewReadmeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutThisProgramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiCheckUpdates = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdatesNowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExamplesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VNCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SOCKSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSOCKSPort = New System.Windows.Forms.TextBox()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.lnklblSite = New System.Windows.Forms.LinkLabel()
        Me.cmsMenu.SuspendLayout()
        Me.cmsMenu2.SuspendLayout()
        Me.gbRedirect.SuspendLayout()
        Me.msMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrTimer
        '
        Me.tmrTimer.Enabled = True
        Me.tmrTimer.Interval = 1000
        '
        'niNotify
        '
        Me.niNotify.ContextMenuStrip = Me.cmsMenu
        Me.niNotify.Icon = CType(resources.GetObject("niNotify.Icon"), System.Drawing.Icon)
        Me.niNotify.Text = "EasyTunnel"
        '
        'cmsMenu
        '
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripSeparator2, Me.tsmiConnectAll, Me.tsmiDisconnectAll, Me.ToolStripMenuItem8, Me.ToolStripMenuItem9})
        Me.cmsMenu.Name = "cmsMenu"
        Me.cmsMenu.Size = New System.Drawing.Size(221, 104)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = My.Resources.Resources.House
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItem2.Text = "Open application"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(217, 6)
        '
        'tsmiConnectAll
        '
        Me.tsmiConnectAll.Image = CType(resources.GetObject("tsmiConnectAll.Image"), System.Drawing.Image)
        Me.tsmiConnectAll.Name = "tsmiConnectAll"
        Me.tsmiConnectAll.Size = New System.Drawing.Size(220, 22)
        Me.tsmiConnectAll.Text = "Connect all tunnels"
        '
        'tsmiDisconnectAll
        '
        Me.tsmiDisconnectAll.Image = CType(resources.GetObject("tsmiDisconnectAll.Image"), System.Drawing.Image)
        Me.tsmiDisconnectAll.Name = "tsmiDisconnectAll"
        Me.tsmiDisconnectAll.Size = New System.Drawing.Size(220, 22)
        Me.tsmiDisconnectAll.Text = "Disconnect all tunnels"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(217, 6)
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Image = CType(resources.GetObject("ToolStripMenuItem9.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(220, 22)
        Me.ToolStripMenuItem9.Text = "&Quit (Closes all connections)"
        '
        'lvList
        '
        Me.lvList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chHost, Me.chUser, Me.chOpened, Me.chInfo})
        Me.lvList.ContextMenuStrip = Me.cmsMenu2
        Me.lvList.FullRowSelect = True
        Me.lvList.GridLines = True
        Me.lvList.Location = New System.Drawing.Point(15, 174)
        Me.lvList.MultiSelect = False
        Me.lvList.Name = "lvList"
        Me.lvList.Size = New System.Drawing.Size(579, 120)
        Me.lvList.TabIndex = 13
        Me.lvList.UseCompatibleStateImageBehavior = False
        Me.lvList.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Alias"
        Me.chName.Width = 115
        '
        'chHost
        '
        Me.chHost.Text = "Host Name"
        Me.chHost.Width = 145
        '
        'chUser
        '
        Me.chUser.Text = "User"
        Me.chUser.Width = 79
        '
        'chOpened
        '
        Me.chOpened.Text = "Alive?"
        Me.chOpened.Width = 46
        '
        'chInfo
        '
        Me.chInfo.Text = "Information"
        Me.chInfo.Width = 178
        '
        'cmsMenu2
        '
        Me.cmsMenu2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiConnect, Me.tsmiDisconnect, Me.ToolStripMenuItem5, Me.ConnectAllTunnelsToolStripMenuItem, Me.DisconnectAllTunnelsToolStripMenuItem, Me.ToolStripMenuItem10, Me.EditToolStripMenuItem, Me.RemoveToolStripMenuItem, Me.CopyToolStripMenuItem})
        Me.cmsMenu2.Name = "cmsMenu"
        Me.cmsMenu2.Size = New System.Drawing.Size(189, 170)
        '
        'tsmiConnect
        '
        Me.tsmiConnect.Image = CType(resources.GetObject("tsmiConnect.Image"), System.Drawing.Image)
        Me.tsmiConnect.Name = "tsmiConnect"
        Me.tsmiConnect.Size = New System.Drawing.Size(188, 22)
        Me.tsmiConnect.Text = "Connect"
        '
        'tsmiDisconnect
        '
        Me.tsmiDisconnect.Image = CType(resources.GetObject("tsmiDisconnect.Image"), System.Drawing.Image)
        Me.tsmiDisconnect.Name = "tsmiDisconnect"
        Me.tsmiDisconnect.Size = New System.Drawing.Size(188, 22)
        Me.tsmiDisconnect.Text = "Disconnect"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(185, 6)
        '
        'ConnectAllTunnelsToolStripMenuItem
        '
        Me.ConnectAllTunnelsToolStripMenuItem.Image = CType(resources.GetObject("ConnectAllTunnelsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ConnectAllTunnelsToolStripMenuItem.Name = "ConnectAllTunnelsToolStripMenuItem"
        Me.ConnectAllTunnelsToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.ConnectAllTunnelsToolStripMenuItem.Text = "&Connect all tunnels"
        '
        'DisconnectAllTunnelsToolStripMenuItem
        '
        Me.DisconnectAllTunnelsToolStripMenuItem.Image = CType(resources.GetObject("DisconnectAllTunnelsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DisconnectAllTunnelsToolStripMenuItem.Name = "DisconnectAllTunnelsToolStripMenuItem"
        Me.DisconnectAllTunnelsToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.DisconnectAllTunnelsToolStripMenuItem.Text = "&Disconnect all tunnels"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(185, 6)
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Image = CType(resources.GetObject("EditToolStripMenuItem.Image"), System.Drawing.Image)
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'RemoveToolStripMenuItem
        '
        Me.RemoveToolStripMenuItem.Image = CType(resources.GetObject("RemoveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.RemoveToolStripMenuItem.Text = "Remove"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = CType(resources.GetObject("CopyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 89)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "User/Pass:"
        '
        'txtPass
        '
        Me.txtPass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPass.Location = New System.Drawing.Point(232, 86)
        Me.txtPass.Name = "txtPass"
        Me.txtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPass.Size = New System.Drawing.Size(127, 20)
        Me.txtPass.TabIndex = 4
        '
        'txtUser
        '
        Me.txtUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUser.Location = New System.Drawing.Point(81, 86)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(134, 20)
        Me.txtUser.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Host Name:"
        '
        'txtHost
        '
        Me.txtHost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtHost.Location = New System.Drawing.Point(81, 61)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(278, 20)
        Me.txtHost.TabIndex = 2
        '
        'btnAdd
        '
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.Location = New System.Drawing.Point(15, 147)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(69, 21)
        Me.btnAdd.TabIndex = 12
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnRemove.Enabled = False
        Me.btnRemove.Location = New System.Drawing.Point(90, 147)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(72, 21)
        Me.btnRemove.TabIndex = 13
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 115)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Port:"
        '
        'txtPort
        '
        Me.txtPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPort.Location = New System.Drawing.Point(81, 112)
        Me.txtPort.MaxLength = 5
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(50, 20)
        Me.txtPort.TabIndex = 5
        Me.txtPort.Text = "443"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Local IP:"
        '
        'txtLocalIP
        '
        Me.txtLocalIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLocalIP.Location = New System.Drawing.Point(64, 20)
        Me.txtLocalIP.MaxLength = 15
        Me.txtLocalIP.Name = "txtLocalIP"
        Me.txtLocalIP.Size = New System.Drawing.Size(145, 20)
        Me.txtLocalIP.TabIndex = 9
        Me.txtLocalIP.Text = "192.168.1.100"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Remote:"
        '
        'txtFromPort
        '
        Me.txtFromPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFromPort.Location = New System.Drawing.Point(64, 46)
        Me.txtFromPort.MaxLength = 5
        Me.txtFromPort.Name = "txtFromPort"
        Me.txtFromPort.Size = New System.Drawing.Size(47, 20)
        Me.txtFromPort.TabIndex = 10
        Me.txtFromPort.Text = "3390"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(120, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(36, 13)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Local:"
        '
        'txtToPort
        '
        Me.txtToPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtToPort.Location = New System.Drawing.Point(162, 46)
        Me.txtToPort.MaxLength = 5
        Me.txtToPort.Name = "txtToPort"
        Me.txtToPort.Size = New System.Drawing.Size(47, 20)
        Me.txtToPort.TabIndex = 11
        Me.txtToPort.Text = "3389"
        '
        'gbRedirect
        '
        Me.gbRedirect.Controls.Add(Me.Label4)
        Me.gbRedirect.Controls.Add(Me.txtToPort)
        Me.gbRedirect.Controls.Add(Me.txtLocalIP)
        Me.gbRedirect.Controls.Add(Me.Label6)
        Me.gbRedirect.Controls.Add(Me.Label5)
        Me.gbRedirect.Controls.Add(Me.txtFromPort)
        Me.gbRedirect.Enabled = False
        Me.gbRedirect.Location = New System.Drawing.Point(368, 61)
        Me.gbRedirect.Name = "gbRedirect"
        Me.gbRedirect.Size = New System.Drawing.Size(226, 71)
        Me.gbRedirect.TabIndex = 8
        Me.gbRedirect.TabStop = False
        Me.gbRedirect.Text = "Redirect Port"
        '
        'cbRedirection
        '
        Me.cbRedirection.AutoSize = True
        Me.cbRedirection.Location = New System.Drawing.Point(368, 36)
        Me.cbRedirection.Name = "cbRedirection"
        Me.cbRedirection.Size = New System.Drawing.Size(102, 17)
        Me.cbRedirection.TabIndex = 7
        Me.cbRedirection.Text = "Use Redirection"
        Me.cbRedirection.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 38)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(138, 13)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Alias (name for connection):"
        '
        'txtConnectionName
        '
        Me.txtConnectionName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtConnectionName.Location = New System.Drawing.Point(156, 35)
        Me.txtConnectionName.Name = "txtConnectionName"
        Me.txtConnectionName.Size = New System.Drawing.Size(203, 20)
        Me.txtConnectionName.TabIndex = 1
        '
        'msMenu
        '
        Me.msMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.AboutToolStripMenuItem, Me.ExamplesToolStripMenuItem})
        Me.msMenu.Location = New System.Drawing.Point(0, 0)
        Me.msMenu.Name = "msMenu"
        Me.msMenu.Size = New System.Drawing.Size(602, 24)
        Me.msMenu.TabIndex = 30
        Me.msMenu.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveSettingsToEncryptedFileToolStripMenuItem, Me.ToolStripMenuItem7, Me.SetMasterPasswordToolStripMenuItem, Me.ToolStripMenuItem11, Me.QuitClosesAllConnectionsToolStripMenuItem1})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'SaveSettingsToEncryptedFileToolStripMenuItem
        '
        Me.SaveSettingsToEncryptedFileToolStripMenuItem.Image = CType(resources.GetObject("SaveSettingsToEncryptedFileToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveSettingsToEncryptedFileToolStripMenuItem.Name = "SaveSettingsToEncryptedFileToolStripMenuItem"
        Me.SaveSettingsToEncryptedFileToolStripMenuItem.Size = New System.Drawing.Size(241, 22)
        Me.SaveSettingsToEncryptedFileToolStripMenuItem.Text = "&Save settings to encrypted file."
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(238, 6)
        '
        'SetMasterPasswordToolStripMenuItem
        '
        Me.SetMasterPasswordToolStripMenuItem.Image = CType(resources.GetObject("SetMasterPasswordToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SetMasterPasswordToolStripMenuItem.Name = "SetMasterPasswordToolStripMenuItem"
        Me.SetMasterPasswordToolStripMenuItem.Size = New System.Drawing.Size(241, 22)
        Me.SetMasterPasswordToolStripMenuItem.Text = "&Set or change master password."
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(238, 6)
        '
        'QuitClosesAllConnectionsToolStripMenuItem1
        '
        Me.QuitClosesAllConnectionsToolStripMenuItem1.Image = CType(resources.GetObject("QuitClosesAllConnectionsToolStripMenuItem1.Image"), System.Drawing.Image)
        Me.QuitClosesAllConnectionsToolStripMenuItem1.Name = "QuitClosesAllConnectionsToolStripMenuItem1"
        Me.QuitClosesAllConnectionsToolStripMenuItem1.Size = New System.Drawing.Size(241, 22)
        Me.QuitClosesAllConnectionsToolStripMenuItem1.Text = "&Quit (Closes all connections)"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cbPopupFailure, Me.cbPopupSuccess, Me.cbMinimize, Me.cbStartMinimized, Me.ToolStripSeparator1, Me.cbConnectAllOnStartup, Me.cbReconnectOnLost})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'cbPopupFailure
        '
        Me.cbPopupFailure.Checked = True
        Me.cbPopupFailure.CheckOnClick = True
        Me.cbPopupFailure.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPopupFailure.Name = "cbPopupFailure"
        Me.cbPopupFailure.Size = New System.Drawing.Size(304, 22)
        Me.cbPopupFailure.Text = "&Popup on connection failure"
        '
        'cbPopupSuccess
        '
        Me.cbPopupSuccess.Checked = True
        Me.cbPopupSuccess.CheckOnClick = True
        Me.cbPopupSuccess.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPopupSuccess.Name = "cbPopupSuccess"
        Me.cbPopupSuccess.Size = New System.Drawing.Size(304, 22)
        Me.cbPopupSuccess.Text = "P&opup on connection success (only minimized)"
        '
        'cbMinimize
        '
        Me.cbMinimize.Checked = True
        Me.cbMinimize.CheckOnClick = True
        Me.cbMinimize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMinimize.Name = "cbMinimize"
        Me.cbMinimize.Size = New System.Drawing.Size(304, 22)
        Me.cbMinimize.Text = "&Minimize to Tray"
        '
        'cbStartMinimized
        '
        Me.cbStartMinimized.CheckOnClick = True
        Me.cbStartMinimized.Name = "cbStartMinimized"
        Me.cbStartMinimized.Size = New System.Drawing.Size(304, 22)
        Me.cbStartMinimized.Text = "Star&t minimized"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(301, 6)
        '
        'cbConnectAllOnStartup
        '
        Me.cbConnectAllOnStartup.CheckOnClick = True
        Me.cbConnectAllOnStartup.Name = "cbConnectAllOnStartup"
        Me.cbConnectAllOnStartup.Size = New System.Drawing.Size(304, 22)
        Me.cbConnectAllOnStartup.Text = "&Connect all tunnels on Startup"
        '
        'cbReconnectOnLost
        '
        Me.cbReconnectOnLost.CheckOnClick = True
        Me.cbReconnectOnLost.Name = "cbReconnectOnLost"
        Me.cbReconnectOnLost.Size = New System.Drawing.Size(304, 22)
        Me.cbReconnectOnLost.Text = "&Keep Alive (auto reconnect Max 3 times)"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewReadmeToolStripMenuItem, Me.AboutThisProgramToolStripMenuItem, Me.ToolStripMenuItem4, Me.tsmiCheckUpdates, Me.CheckForUpdatesNowToolStripMenuItem})
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.AboutToolStripMenuItem.Text = "&Help"
        '
        'ViewReadmeToolStripMenuItem
        '
        Me.ViewReadmeToolStripMenuItem.Image = CType(resources.GetObject("ViewReadmeToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ViewReadmeToolStripMenuItem.Name = "ViewReadmeToolStripMenuItem"
        Me.ViewReadmeToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.ViewReadmeToolStripMenuItem.Text = "&View Readme"
        '
        'AboutThisProgramToolStripMenuItem
        '
        Me.AboutThisProgramToolStripMenuItem.Image = CType(resources.GetObject("AboutThisProgramToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AboutThisProgramToolStripMenuItem.Name = "AboutThisProgramToolStripMenuItem"
        Me.AboutThisProgramToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.AboutThisProgramToolStripMenuItem.Text = "&About this program"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(224, 6)
        '
        'tsmiCheckUpdates
        '
        Me.tsmiCheckUpdates.Checked = True
        Me.tsmiCheckUpdates.CheckOnClick = True
        Me.tsmiCheckUpdates.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmiCheckUpdates.Name = "tsmiCheckUpdates"
        Me.tsmiCheckUpdates.Size = New System.Drawing.Size(227, 22)
        Me.tsmiCheckUpdates.Text = "Check for updates on Startup"
        '
        'CheckForUpdatesNowToolStripMenuItem
        '
        Me.CheckForUpdatesNowToolStripMenuItem.Image = CType(resources.GetObject("CheckForUpdatesNowToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CheckForUpdatesNowToolStripMenuItem.Name = "CheckForUpdatesNowToolStripMenuItem"
        Me.CheckForUpdatesNowToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.CheckForUpdatesNowToolStripMenuItem.Text = "Check for updates Now..."
        '
        'ExamplesToolStripMenuItem
        '
        Me.ExamplesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoteToolStripMenuItem, Me.VNCToolStripMenuItem, Me.SOCKSToolStripMenuItem})
        Me.ExamplesToolStripMenuItem.Name = "ExamplesToolStripMenuItem"
        Me.ExamplesToolStripMenuItem.Size = New System.Drawing.Size(112, 20)
        Me.ExamplesToolStripMenuItem.Text = "Auto-fill (examples)"
        '
        'RemoteToolStripMenuItem
        '
        Me.RemoteToolStripMenuItem.Image = CType(resources.GetObject("RemoteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RemoteToolStripMenuItem.Name = "RemoteToolStripMenuItem"
        Me.RemoteToolStripMenuItem.Size = New System.Drawing.Size(316, 22)
        Me.RemoteToolStripMenuItem.Text = "&Remote Desktop Connection using 3390-->3389"
        '
        'VNCToolStripMenuItem
        '
        Me.VNCToolStripMenuItem.Image = CType(resources.GetObject("VNCToolStripMenuItem.Image"), System.Drawing.Image)
        Me.VNCToolStripMenuItem.Name = "VNCToolStripMenuItem"
        Me.VNCToolStripMenuItem.Size = New System.Drawing.Size(316, 22)
        Me.VNCToolStripMenuItem.Text = "&VNC Connection using 5900-->5900"
        '
        'SOCKSToolStripMenuItem
        '
        Me.SOCKSToolStripMenuItem.Image = CType(resources.GetObject("SOCKSToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SOCKSToolStripMenuItem.Name = "SOCKSToolStripMenuItem"
        Me.SOCKSToolStripMenuItem.Size = New System.Drawing.Size(316, 22)
        Me.SOCKSToolStripMenuItem.Text = "&SOCKS over proxy on 8080"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(235, 115)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(68, 13)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "SOCKS Port:"
        '
        'txtSOCKSPort
        '
        Me.txtSOCKSPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSOCKSPort.Location = New System.Drawing.Point(309, 112)
        Me.txtSOCKSPort.MaxLength = 5
        Me.txtSOCKSPort.Name = "txtSOCKSPort"
        Me.txtSOCKSPort.Size = New System.Drawing.Size(50, 20)
        Me.txtSOCKSPort.TabIndex = 6
        Me.txtSOCKSPort.Text = "8080"
        '
        'btnEdit
        '
        Me.btnEdit.Enabled = False
        Me.btnEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEdit.Location = New System.Drawing.Point(175, 147)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(89, 21)
        Me.btnEdit.TabIndex = 32
        Me.btnEdit.Text = "Edit Selected"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Enabled = False
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(270, 147)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(89, 21)
        Me.btnCopy.TabIndex = 33
        Me.btnCopy.Text = "Copy Selected"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'lnklblSite
        '
        Me.lnklblSite.AutoSize = True
        Me.lnklblSite.Location = New System.Drawing.Point(377, 151)
        Me.lnklblSite.Name = "lnklblSite"
        Me.lnklblSite.Size = New System.Drawing.Size(200, 13)
        Me.lnklblSite.TabIndex = 34
        Me.lnklblSite.TabStop = True
        Me.lnklblSite.Text = "Click here to visit EasyTunnel's WebSite."
        Me.lnklblSite.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnAdd
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnRemove
        Me.ClientSize = New System.Drawing.Size(602, 313)
        Me.Controls.Add(Me.msMenu)
        Me.Controls.Add(Me.txtSOCKSPort)
        Me.Controls.Add(Me.lnklblSite)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.lvList)
        Me.Controls.Add(Me.cbRedirection)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.txtConnectionName)
        Me.Controls.Add(Me.gbRedirect)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtHost)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.txtPass)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(610, 340)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EasyTunnel - QuanoRo"
        Me.cmsMenu.ResumeLayout(False)
        Me.cmsMenu2.ResumeLayout(False)
        Me.gbRedirect.ResumeLayout(False)
        Me.gbRedirect.PerformLayout()
        Me.msMenu.ResumeLayout(False)
        Me.msMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrTimer As System.Windows.Forms.Timer
    Friend WithEvents niNotify As System.Windows.Forms.NotifyIcon
    Friend WithEvents lvList As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chHost As System.Windows.Forms.ColumnHeader
    Friend WithEvents chUser As System.Windows.Forms.ColumnHeader
    Friend WithEvents chOpened As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPass As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtLocalIP As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFromPort As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtToPort As System.Windows.Forms.TextBox
    Friend WithEvents gbRedirect As System.Windows.Forms.GroupBox
    Friend WithEvents cbRedirection As System.Windows.Forms.CheckBox
    Friend WithEvents chInfo As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtConnectionName As System.Windows.Forms.TextBox
    Friend WithEvents msMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbPopupFailure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbMinimize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewReadmeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutThisProgramToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiConnectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDisconnectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiCheckUpdates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsMenu2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiConnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDisconnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdatesNowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtSOCKSPort As System.Windows.Forms.TextBox
    Friend WithEvents cbConnectAllOnStartup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbStartMinimized As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbReconnectOnLost As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectAllTunnelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectAllTunnelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lnklblSite As System.Windows.Forms.LinkLabel
    Friend WithEvents ExamplesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VNCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SOCKSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbPopupSuccess As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveSettingsToEncryptedFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitClosesAllConnectionsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetMasterPasswordToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator

End Class
