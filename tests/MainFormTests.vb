Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Public Class MainFormTests
    Inherits Harness

    ''' <summary>
    ''' This gives every unicast address of the adapter whose description matches the combo box
    ''' text; First throws when no adapter has that description.
    ''' </summary>
    Private Shared Function AddressesOf(adapter As String) As IEnumerable(Of String)
        Return NetworkInterface.GetAllNetworkInterfaces().First(Function(n) n.Description = adapter).GetIPProperties().UnicastAddresses.Select(Function(u) u.Address.ToString())
    End Function

    <Test>
    Public Sub StartWarnsOfRunningMach3ThenShowsNameAddressAndQrCode()
        StartMach3()
        Dim form As MainForm = OpenMain()
        ' When Mach3 is already running, the warning is the only message box opened while the form
        ' loads.
        Assert.That(Messages, [Is].EqualTo({My.Resources.Uyari1}))
        Assert.That(form.Comp_name.Text, [Is].EqualTo(Dns.GetHostName()))
        Assert.That(form.ComboBox1.Items, [Is].Not.Empty)
        Assert.That(AddressesOf(form.ComboBox1.Text), Has.Member(form.Comp_ipaddress.Text))
        Assert.That(form.Pic_code.Image, [Is].Not.Null)
    End Sub

    <Test>
    Public Sub ChosenAdapterChangesAddressAndCodeAndIsRemembered()
        Dim form As MainForm = OpenMain()
        ' With fewer than two adapters the test ends as inconclusive instead of failing.
        Assume.That(form.ComboBox1.Items.Count, [Is].AtLeast(2), "needs two active network adapters")
        Dim firstCode As Image = form.Pic_code.Image
        form.ComboBox1.SelectedIndex = 1
        ' Choosing another adapter must build a new QR image, not keep the old instance.
        Assert.That(form.Pic_code.Image, [Is].Not.SameAs(firstCode))
        For index As Integer = form.ComboBox1.Items.Count - 1 To 1 Step -1 ' .ci/run gives one adapter two addresses, the other none
            form.ComboBox1.SelectedIndex = index
            Assert.That(AddressesOf(form.ComboBox1.Text), Has.Member(form.Comp_ipaddress.Text))
        Next
        Reopen(form)
        ' The selected adapter index survives a save and reload of settings.
        Assert.That(OpenMain().ComboBox1.SelectedIndex, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub OptionBoxesAreSavedAndRestored()
        Dim form As MainForm = OpenMain()
        form.Run_start.Checked = True
        form.Minimize_start.Checked = True
        Dim run As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RunKey)
        ' The Run value is the quoted path of the program's executable, joined with a backslash.
        Assert.That(run.GetValue(Product), [Is].EqualTo("""" & Application.StartupPath & "\" & Product & ".exe"""))
        Reopen(form)
        form = My.Forms.MainForm
        Dim stateAfterLoad As FormWindowState
        ' WindowState is sampled during Load, so the check proves the minimized start is applied
        ' by the time Load runs, not later.
        AddHandler form.Load, Sub() stateAfterLoad = form.WindowState
        Answer(AddressOf form.Show)
        Assert.That({form.Run_start.Checked, form.Minimize_start.Checked, form.Minimizetray.Checked}, [Is].EqualTo({True, True, False}))
        Assert.That(stateAfterLoad, [Is].EqualTo(FormWindowState.Minimized))
        form.Minimize_start.Checked = False
        form.Minimizetray.Checked = True
        Reopen(form)
        form = OpenMain()
        Assert.That({form.Minimize_start.Checked, form.Minimizetray.Checked, form.WindowState = FormWindowState.Normal}, [Is].EqualTo({False, True, True}))
        form.Hide() ' Xvfb has no window manager to iconify a window; Mono reports an unmapped one as minimized
        form.WindowState = FormWindowState.Minimized
        ' With the tray option set, minimizing shows the tray icon and removes the taskbar entry;
        ' WaitFor allows for these changes arriving through messages.
        WaitFor(Function() form.NotifyIcon1.Visible And Not form.ShowInTaskbar)
        Assert.That(form.NotifyIcon1.BalloonTipText, [Is].EqualTo(My.Resources.Uyari3))
        ' Clicking the tray icon must restore the window, put it back in the taskbar and hide the
        ' icon.
        Invoke(form, "NotifyIcon1_Click", Nothing, EventArgs.Empty)
        WaitFor(Function() form.WindowState = FormWindowState.Normal And form.ShowInTaskbar And Not form.NotifyIcon1.Visible)
        form.Run_start.Checked = False
        ' Unchecking the option removes the Run value completely.
        Assert.That(run.GetValue(Product), [Is].Null)
    End Sub

    <Test>
    Public Sub ProfileButtonSwapsToSettingsWindowAndBack()
        Dim form As MainForm = OpenMain()
        form.SetProfile.PerformClick()
        Dim settings As SettingForm = My.Forms.SettingForm
        Assert.That(settings.Visible And Not form.Visible)
        settings.ButtonMainScreen.PerformClick()
        Assert.That(form.Visible And settings.IsDisposed)
        form.SetProfile.PerformClick()
        My.Forms.SettingForm.Close()
        Assert.That(form.Visible)
    End Sub

    <Test>
    Public Sub PeersWriteAndReadRegistersAndOwnClientConnects()
        Dim form As MainForm = OpenMain()
        ' The label must differ from the text shown after a disconnect, which shows that the
        ' form's own client is connected.
        Assert.That(form.Msglabel.Text, [Is].Not.EqualTo(My.Resources.Uyari2))
        ' Function 16 writes 2 registers from address 100 with a 4-byte payload: register 100 gets
        ' 0x0102 and register 101 gets 0x0304.
        Modbus(16, 0, 100, 0, 2, 4, 1, 2, 3, 4)
        Modbus(6, 0, 102, 0, 9)
        ' Reading 3 registers from 100 returns function 3, byte count 6, then 01 02, 03 04 and 00
        ' 09, the last being the value function 6 put at 102.
        Assert.That(Modbus(3, 0, 100, 0, 3), [Is].EqualTo(New Byte() {3, 6, 1, 2, 3, 4, 0, 9}))
    End Sub

    <Test>
    Public Sub StatusFollowsMach3AndPhoneRegisters()
        Dim form As MainForm = OpenMain()
        ' The registers are cleared first: a later server whose Listen finds port 502 taken leaves
        ' the first server serving, so values from earlier tests can remain.
        For Each register As Integer In {10014, 11000, 11001, 11002, 11003, 11004, 11005, 11033}
            SetRegister(register, 0)
        Next
        SetRegister(10014, 1)
        Tick(form)
        ' With 10014 set and no Mach3 running, the label shows Uyari5 in red and the Mach3 image's
        ' corner pixel is not white.
        Assert.That({form.Msglabel.Text, form.Msglabel.ForeColor}, [Is].EqualTo({My.Resources.Uyari5, Color.Red}))
        Assert.That(CType(form.Artsoftimg.Image, Bitmap).GetPixel(0, 0).ToArgb(), [Is].Not.EqualTo(Color.White.ToArgb()))
        StartMach3()
        Tick(form)
        ' Once Mach3 runs, the label changes to Uyari6 and the image's corner pixel turns white.
        Assert.That({form.Msglabel.Text, form.Msglabel.ForeColor}, [Is].EqualTo({My.Resources.Uyari6, Color.Red}))
        Assert.That(CType(form.Artsoftimg.Image, Bitmap).GetPixel(0, 0).ToArgb(), [Is].EqualTo(Color.White.ToArgb()))
        SetRegister(11033, 1)
        SetRegister(11003, 1)
        Tick(form)
        ' Setting 11033 and 11003 moves the status to Uyari7 in green and turns the phone image's
        ' corner white.
        Assert.That({form.Msglabel.Text, form.Msglabel.ForeColor}, [Is].EqualTo({My.Resources.Uyari7, Color.Green}))
        Assert.That(CType(form.Phoneimg.Image, Bitmap).GetPixel(0, 0).ToArgb(), [Is].EqualTo(Color.White.ToArgb()))
        SetRegister(10014, 0)
        Tick(form)
        ' With 10014 cleared, the label goes back to Uyari5 although Mach3 still runs and the
        ' phone registers stay set.
        Assert.That(form.Msglabel.Text, [Is].EqualTo(My.Resources.Uyari5))
    End Sub

    <Test>
    Public Sub StatusReportsLostConnectionAndFailingReads()
        Dim form As MainForm = OpenMain()
        Dim client As Object = ModClientOf(form)
        ' Disconnect sets the client to Nothing, which the next tick must report as Uyari2 in
        ' black.
        client.Disconnect()
        Tick(form)
        Assert.That({form.Msglabel.Text, form.Msglabel.ForeColor}, [Is].EqualTo({My.Resources.Uyari2, Color.Black}))
        ' Port 0 lets the system pick a free port; the listener accepts once and closes that
        ' connection, so the client is connected to a peer that answers nothing.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        client.Port = CType(silent.LocalEndpoint, IPEndPoint).Port
        client.Connect()
        silent.AcceptTcpClient().Close()
        silent.Stop()
        Tick(form)
        ' The next read sees the closed stream (ReadExactly throws EndOfStreamException when Read
        ' returns 0), which must show Uyari4 in red.
        Assert.That({form.Msglabel.Text, form.Msglabel.ForeColor}, [Is].EqualTo({My.Resources.Uyari4, Color.Red}))
    End Sub

    <Test>
    Public Sub PhoneBrowsesFoldersSeeingOnlyGCodeFiles()
        OpenMain()
        Dim jobs As String = Directory.CreateDirectory(Path.Combine(Mach3Folder, "jobs")).FullName
        Directory.CreateDirectory(Path.Combine(jobs, "sub"))
        For Each name As String In {"a.tap", "b.NC", "c.exe"}
            File.WriteAllText(Path.Combine(jobs, name), "")
        Next
        ' The subfolder and the G-code files are listed while c.exe is not; b.NC shows that the
        ' extension match ignores case.
        Dim expected As String() = {Path.Combine(jobs, "sub"), Path.Combine(jobs, "a.tap"), Path.Combine(jobs, "b.NC")}
        Assert.That(Phone(jobs), [Is].EquivalentTo(expected))
        Assert.That(My.Settings.lastDir, [Is].EqualTo(jobs))
        ' start lists the last remembered folder again.
        Assert.That(Phone("start"), [Is].EquivalentTo(expected))
        ' Going up one level from jobs lists Mach3Folder, which contains jobs, and makes it the
        ' remembered folder.
        Assert.That(Phone("..\"), Has.Member(jobs))
        Assert.That(My.Settings.lastDir, [Is].EqualTo(Mach3Folder))
    End Sub

    <Test>
    Public Sub PhoneGetsDrivesAboveRootAndNothingForMissingFolder()
        OpenMain()
        Phone("/")
        ' A missing folder gives an empty list and leaves the remembered folder at "/".
        Assert.That(Phone(Path.Combine(Mach3Folder, "missing")), [Is].Empty)
        Assert.That(My.Settings.lastDir, [Is].EqualTo("/"))
        ' Going up from the root lists the logical drives.
        Assert.That(Phone("..\"), [Is].EquivalentTo(Environment.GetLogicalDrives()))
    End Sub

    <Test>
    Public Sub LoadFileReachesMach3OnlyWhileItRuns()
        OpenMain()
        ' The trailing start makes the server reply with a list, so by the time Phone returns the
        ' LOAD_FILE before it has been handled; without Mach3 nothing reaches the document.
        Phone("LOAD_FILE:/jobs/part.tap", "start")
        Assert.That(OutputLines(), [Is].Empty)
        StartMach3()
        Phone("LOAD_FILE:/jobs/notes.pdf", "LOAD_FILE:/jobs/part.tap", "start")
        ' The pdf request produces no output, and the tap file gives the button call followed by
        ' the load.
        Assert.That(OutputLines(), [Is].EqualTo({"DoOEMButton 169", "LoadFile /jobs/part.tap"}))
    End Sub

    <Test>
    Public Sub EditedFileIsSavedAndLoadedIntoMach3()
        OpenMain()
        StartMach3()
        ' The lines between the START and END markers are written to Edited_GCode.tap in the temp
        ' folder, which is then loaded into Mach3.
        Phone("START_EDITED_FILE", "G0 X1", "G1 Y2", "END_EDITED_FILE", "start")
        Dim edited As String = Path.Combine(Path.GetTempPath(), "Edited_GCode.tap")
        Assert.That(File.ReadAllLines(edited), [Is].EqualTo({"G0 X1", "G1 Y2"}))
        Assert.That(OutputLines(), [Is].EqualTo({"DoOEMButton 169", "LoadFile " & edited}))
        Using second As New TcpClient("127.0.0.1", 24542)
            Dim secondWriter As New StreamWriter(second.GetStream()) With {.AutoFlush = True}
            secondWriter.WriteLine("START_EDITED_FILE")
            secondWriter.WriteLine("G0 X3")
            ' The pause lets the server take in the second phone's unfinished file before the
            ' first phone browses.
            Threading.Thread.Sleep(300)
            Assert.That(Phone(Mach3Folder), Has.Member(Path.Combine(Mach3Folder, "macros")), "the first phone browses while the second sends")
            secondWriter.WriteLine("END_EDITED_FILE")
            ' Four output lines means the second load added its button call and LoadFile.
            WaitFor(Function() OutputLines().Length = 4)
        End Using
        ' The second upload overwrites the file, so only its own line remains.
        Assert.That(File.ReadAllLines(edited), [Is].EqualTo({"G0 X3"}))
        Threading.Thread.Sleep(300)
        ' After the second connection closes, the first one still gets answers.
        Assert.That(Phone("start"), Has.Member(Path.Combine(Mach3Folder, "macros")), "the first phone outlives the second")
    End Sub

    <Test>
    Public Sub StartMach3ButtonRunsProfileAndCheckboxStartsItWithProgram()
        Dim form As MainForm = OpenMain()
        ' With no Mach3 folder or profile set, both the button and the checkbox are disabled; the
        ' tick below re-evaluates them after the settings change.
        Assert.That(form.StartMach3.Enabled Or form.StartMachCheckbox.Enabled, [Is].False)
        My.Settings.mach3dir = StandIn
        My.Settings.mach3profile = "Mach3Mill"
        Tick(form)
        form.StartMach3.PerformClick()
        WaitForMach3()
        Dim mach3 As Process = Process.GetProcessesByName("Mach3")(0)
        ' /proc cmdline separates arguments with NUL bytes, so this checks that Mach3 was started
        ' with "/p Mach3Mill" as its last two arguments.
        Assert.That(File.ReadAllText("/proc/" & mach3.Id & "/cmdline"), Does.EndWith("/p" & vbNullChar & "Mach3Mill" & vbNullChar))
        form.StartMachCheckbox.Checked = True
        mach3.Kill()
        mach3.WaitForExit()
        Reopen(form)
        OpenMain()
        ' With the checkbox saved as checked, opening the main form again must start Mach3 by
        ' itself.
        WaitForMach3()
    End Sub

    <Test>
    Public Sub ClosingStopsFileServerAndModbusClient()
        Dim form As MainForm = OpenMain()
        Dim client As Object = ModClientOf(form)
        form.Close()
        Assert.That(client.Connected, [Is].False)
        ' With the file server stopped, connecting to port 24542 is refused and the TcpClient
        ' constructor throws.
        Assert.Throws(Of SocketException)(Sub() Phone("start"))
    End Sub

    <Test>
    Public Sub DoubleClickOnPictureAuthorizesProgramInFirewall()
        Dim form As MainForm = OpenMain()
        ' OnDoubleClick is protected, so it is invoked by reflection to raise the picture's
        ' DoubleClick event.
        Invoke(form.PictureBox1, "OnDoubleClick", EventArgs.Empty)
        Dim exe As String = Application.StartupPath & "\" & Product & ".exe"
        ' The stub's Add prints the name and image path, so this line proves exactly one
        ' application was added, named after the product.
        Assert.That(OutputLines(), [Is].EqualTo({"AuthorizedApplication " & Product & " " & exe}))
        Assert.That(form.WriteRuleFirewall(), [Is].True)
    End Sub
End Class
