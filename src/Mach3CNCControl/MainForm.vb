Imports System.Net
Imports System.Net.Dns
Imports System.Net.Sockets
Imports EasyModbus
Imports System.Net.Sockets.SocketOptionName
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Mach4
Imports System.Threading
Imports System.IO
Imports QRCoder
Imports System.Net.NetworkInformation


Namespace Mach3CNCControl
''' <summary>
''' Runs a desktop window that links a phone client with the Mach3 process on the same PC. On load
''' it lists the IPv4 adapters and shows the chosen address as a QR code. It connects a Modbus
''' client to the local host, and only if that succeeds does it open a TCP listener on port 24542
''' that serves each phone connection on its own thread. Over that line protocol the phone browses
''' drives and folders, each reply ending in END_OF_LIST, asks for a G-code file to be loaded, or
''' streams an edited file between START_EDITED_FILE and END_EDITED_FILE, and loads reach Mach3
''' through its COM automation object. A timer polls Modbus holding registers to update the status
''' images and message label and to bring Mach3's window to the front, while adapter, startup,
''' last-folder and profile choices persist in My.Settings.
''' </summary>
Public Class MainForm
    Private ReadOnly ModClient As New ModbusClient
    Public easyModbusTCPServer As New ModbusServer
    ''' <summary>
    ''' IPv4 addresses kept in step with ComboBox1.Items, so index i in the combo box always maps to
    ''' iplist(i); MainForm_Load keeps that alignment and ComboBox1_SelectedIndexChanged relies on
    ''' it.
    ''' </summary>
    Private ReadOnly iplist As New List(Of String)
    Declare Auto Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Declare Auto Function GetForegroundWindow Lib "user32.dll" () As IntPtr

    Private server As TcpListener
    Private client As TcpClient
    Private reader As StreamReader
    Private writer As StreamWriter
    Private listenerThread As Thread
    Private isRunning As Boolean = False
    ''' <summary>
    ''' Guards disposal of the per-connection writer in HandleClient's Finally against the cleanup
    ''' in MainForm_FormClosing.
    ''' </summary>
    Private ReadOnly writerLock As New Object

    ' Each phone is served on a thread of its own, so an edited file and a folder list belong to that thread.
    <ThreadStatic> Private Shared isReceivingFile As Boolean
    ''' <summary>
    ''' Created fresh in HandleClient for each connection thread; on any other thread these fields
    ''' are Nothing, so HandleClientMessage must only run on a thread started through HandleClient.
    ''' </summary>
    <ThreadStatic> Private Shared tempFileLines As List(Of String)

    <ThreadStatic> Private Shared DirList As List(Of String)
    ''' <summary>
    ''' Lower-case extensions that filter both the folder listing and LOAD_FILE requests; callers
    ''' lower-case the extension before looking it up, so ".NC" also matches.
    ''' </summary>
    Private ReadOnly KabulEdilenUzantilar As New List(Of String) From {".tap", ".nc", ".ncc", ".ngc", ".cnc", ".txt", ".gcode", ".gc", ".mpr"}


    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim netInterfaces() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()

        For Each netInterface As NetworkInterface In netInterfaces
            ' Skips loopback and adapters that are not up, so a disconnected card never reaches
            ' the list.
            If netInterface.NetworkInterfaceType = NetworkInterfaceType.Loopback Or netInterface.OperationalStatus <> OperationalStatus.Up Then
                Continue For
            End If

            ComboBox1.Items.Add(netInterface.Description)

            Dim uniAddresses As UnicastIPAddressInformationCollection = netInterface.GetIPProperties().UnicastAddresses

            For Each uni As UnicastIPAddressInformation In uniAddresses
                If uni.Address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    iplist.Add(uni.Address.ToString)
                    Exit For ' one address for each adapter in the list
                End If
            Next
            ' When an adapter has only IPv6 addresses, its description was added but no address
            ' was, for example 3 items against 2 addresses, so the last item is removed to restore
            ' the one-to-one index match.
            If iplist.Count < ComboBox1.Items.Count Then ComboBox1.Items.RemoveAt(ComboBox1.Items.Count - 1) ' no IPv4 address
        Next

        Comp_name.Text = GetHostName()

        ' The saved index is applied only while it is in range; setting SelectedIndex raises
        ' SelectedIndexChanged, which fills the IP label and draws the QR code.
        If (ComboBox1.Items.Count > My.Settings.netadapter) Then
            ComboBox1.SelectedIndex = My.Settings.netadapter
        End If

        easyModbusTCPServer.Listen()

        Me.Linkyazi.Links.Add(0, 39, "https://www.cnc-remote.example/Mach3CNCControl")

        Dim MyRegistry As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
        ' The checkbox reflects whether a Run entry exists under the current user's key. Setting
        ' Checked here also raises Run_start_CheckedChanged, which rewrites or deletes that same
        ' value.
        If Not MyRegistry.GetValue(Application.ProductName, Nothing) Is Nothing Then
            Run_start.Checked = True
        Else
            Run_start.Checked = False
        End If

        If My.Settings.ministart = True Then
            Me.WindowState = FormWindowState.Minimized

            Minimize_start.Checked = True
        Else
            Minimize_start.Checked = False
        End If

        If My.Settings.minisystray = True Then

            Minimizetray.Checked = True

        Else
            Minimizetray.Checked = False
        End If

        Dim machproc As Integer = Process.GetProcessesByName("Mach3").Count
        If machproc > 0 Then
            MessageBox.Show(My.Resources.Uyari1)
        End If

        If My.Settings.mach3profile = "" Then
            StartMach3.Enabled = False
            StartMachCheckbox.Enabled = False
        Else
            StartMach3.Enabled = True
            StartMachCheckbox.Enabled = True
        End If

        ModClient.IPAddress = "127.0.0.1"
        ' 502 is the standard Modbus TCP port; the timer reads registers through this connection.
        ModClient.Port = 502

        ' StartServer sits in the same Try as Connect, so if the Modbus connection fails the phone
        ' listener is never started and only the warning is shown.
        Try
            ModClient.Connect()
            StartServer()
        Catch ex As Exception
            Msglabel.Text = My.Resources.Uyari2
        End Try

        If My.Settings.mach3startup = True Then
            StartMachCheckbox.Checked = True
            Dim psi As New ProcessStartInfo
            psi.FileName = My.Settings.mach3dir + "\Mach3.exe"
            psi.WorkingDirectory = My.Settings.mach3dir
            ' Passes the saved profile after the /p switch; the same start info is built in
            ' StartMach3_Click.
            psi.Arguments = " /p " & My.Settings.mach3profile
            Process.Start(psi)
        Else
            StartMachCheckbox.Checked = False
        End If

        Timer1.Enabled = True

    End Sub

    Private Sub StartServer()
        ' Listens on every local interface, so the phone can reach any address shown in the QR
        ' code.
        server = New TcpListener(IPAddress.Any, 24542)
        server.Start()
        isRunning = True
        listenerThread = New Thread(AddressOf ListenForClients)
        ' Background threads do not keep the process alive after the form closes.
        listenerThread.IsBackground = True
        listenerThread.Start()
    End Sub

    Private Sub ListenForClients()
        ' AcceptTcpClient blocks; once FormClosing clears isRunning and stops the listener, the
        ' blocked call throws, the Catch swallows it and the loop test then ends the thread.
        While isRunning
            Try
                Dim tcpClient As TcpClient = server.AcceptTcpClient()
                ' Each connection gets its own thread, which is why the receive buffer and folder
                ' list are ThreadStatic.
                Dim clientThread As New Thread(Sub() HandleClient(tcpClient))
                clientThread.IsBackground = True
                clientThread.Start()
            Catch ex As Exception
                ' Sunucu kapatılmış olabilir, döngü sonlanır
            End Try
        End While
    End Sub

    Private Sub HandleClient(tcpClient As TcpClient)
        Dim writer As StreamWriter = Nothing
        ' Sets up this thread's ThreadStatic buffers before any message is handled.
        tempFileLines = New List(Of String)
        DirList = New List(Of String)
        Try
            Using networkStream As NetworkStream = tcpClient.GetStream()
                Using reader As New StreamReader(networkStream)
                    ' AutoFlush sends each reply line at once, so the phone sees list entries
                    ' without waiting for a buffer to fill.
                    writer = New StreamWriter(networkStream) With {.AutoFlush = True}

                    While isRunning
                        Dim line As String = reader.ReadLine()
                        ' ReadLine returns Nothing when the phone closes its side, which ends the
                        ' session normally.
                        If line Is Nothing Then Exit While

                        HandleClientMessage(line, writer)
                    End While
                End Using
            End Using
        Catch
            ' istemci bağlantısı kapandı
        Finally
            ' Runs on every exit path, whether end of stream, isRunning cleared or an I/O error,
            ' so the writer is released and the socket closed exactly once per connection.
            SyncLock writerLock
                writer?.Dispose()
                writer = Nothing
            End SyncLock
            tcpClient.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Handles one protocol line. While a file is being received, every line, blank ones included,
    ''' goes to the buffer untrimmed until the end marker arrives; otherwise a line is
    ''' LOAD_FILE:&lt;path&gt;, "..\" for the parent folder, "start" for the last folder, or a path
    ''' to list.
    ''' </summary>
    Private Sub HandleClientMessage(line As String, writer As StreamWriter)
        If line Is Nothing Then Exit Sub
        Try
            Dim trimmedLine = line.Trim()

            ' The markers are matched on the trimmed line and tested before isReceivingFile, so a
            ' marker ends or restarts a transfer even in the middle of one.
            If trimmedLine = "START_EDITED_FILE" Then
                isReceivingFile = True
                tempFileLines.Clear()

            ElseIf trimmedLine = "END_EDITED_FILE" Then
                isReceivingFile = False
                ' The "android" marker tells SaveAndLoadToMach3 to write the buffered lines to a
                ' temp file instead of loading a path.
                SaveAndLoadToMach3(tempFileLines, "android")

            ElseIf isReceivingFile Then
                tempFileLines.Add(line)

            Else
                ' Only outside a transfer are empty lines ignored; an empty path would otherwise
                ' list the drives.
                If String.IsNullOrEmpty(line) Then Return

                If line.StartsWith("LOAD_FILE:") Then
                    ' Strips the 10-character prefix, so "LOAD_FILE:C:\jobs\part.NC" gives
                    ' "C:\jobs\part.NC", whose lower-cased extension ".nc" is accepted.
                    Dim filePath As String = line.Substring(10)
                    ' Only the G-code files that the folder list offers are loaded.
                    If KabulEdilenUzantilar.Contains(Path.GetExtension(filePath).ToLowerInvariant()) Then SaveAndLoadToMach3(tempFileLines, filePath)
                    Exit Sub
                End If

                Dim targetPath As String = ""
                Dim currentPath As String = My.Settings.lastDir

                ' Navigation is relative to the last folder saved by GetDirectories. For example,
                ' "C:\CNC\Parts" goes up to "C:\CNC", while a drive root such as "C:\" has no
                ' parent, so the empty target lists the drives.
                If line = "..\" Then
                    If String.IsNullOrEmpty(currentPath) Then
                        targetPath = ""
                    Else
                        Dim parentPath = System.IO.Path.GetDirectoryName(currentPath)
                        If Not String.IsNullOrEmpty(parentPath) Then
                            targetPath = parentPath
                        Else
                            targetPath = ""
                        End If
                    End If
                ElseIf line = "start" Then
                    targetPath = currentPath
                Else
                    targetPath = line
                End If

                ' Önceki listeyi sıfırla
                GetDirectories(targetPath, DirList)

                ' Yanıtı yaz
                SyncLock writer
                    ' The lock on this connection's writer keeps the entries and the END_OF_LIST
                    ' terminator together as one block, which the phone uses to know the list is
                    ' complete.
                    For Each item In DirList
                        writer.WriteLine(item)
                    Next
                    writer.WriteLine("END_OF_LIST")
                    writer.Flush()
                End SyncLock
            End If

        Catch ex As Exception
            ' Sessizce yut
        End Try
    End Sub


    ''' <summary>
    ''' Loads a file into a running Mach3 through its COM automation. With filedir "android" the
    ''' lines are saved first to a temp file, which is overwritten on each edit; any other value is
    ''' loaded as a path and the lines are ignored.
    ''' </summary>
    Private Sub SaveAndLoadToMach3(lines As List(Of String), filedir As String)
        Try

            ' Without a running Mach3 process there is no COM object to attach to, so the request
            ' is dropped silently.
            If Process.GetProcessesByName("Mach3").Count = 0 Then Return

            ' GetObject with no path attaches to the already running automation object and does
            ' not start a new instance.
            Dim oApp As IMach4 = CType(GetObject(, "Mach4.Document"), IMach4)
            Dim document As IMyScriptObject = CType(oApp.GetScriptDispatch, IMyScriptObject)

            document.DoOEMButton(169)

            ' Waits 200 ms between the button call and the file load.
            Thread.Sleep(200)

            If filedir = "android" Then
                Dim tempPath = Path.Combine(System.IO.Path.GetTempPath(), "Edited_GCode.tap")
                File.WriteAllLines(tempPath, lines)
                document.LoadFile(tempPath)
            Else
                document.LoadFile(filedir)
            End If

        Catch ex As Exception
            MessageBox.Show("Dosya yüklenirken hata: " & ex.Message)
        End Try
    End Sub

    Private Sub GetDirectories(StartPath As String, ByRef DirectoryList As List(Of String))
        Try
            ' The list is cleared first, so a failed listing leaves it empty and the phone
            ' receives only END_OF_LIST.
            DirectoryList.Clear()

            ' An empty path means the top level, which is the logical drives such as "C:\".
            If String.IsNullOrEmpty(StartPath) Then
                ' Bilgisayardaki diskleri listele
                For Each drive As String In Environment.GetLogicalDrives()
                    DirectoryList.Add(drive)
                Next
            Else
                ' Klasörler
                For Each folder As String In Directory.GetDirectories(StartPath)
                    ' Folders come before files, and every folder is listed, while files pass the
                    ' extension filter.
                    DirectoryList.Add(folder)
                Next

                ' Sadece belirli uzantılarla dosyalar
                For Each file As String In Directory.GetFiles(StartPath)
                    Dim ext = Path.GetExtension(file).ToLowerInvariant()
                    If KabulEdilenUzantilar.Contains(ext) Then
                        DirectoryList.Add(file)
                    End If
                Next
            End If

            ' Son dizini kaydet
            My.Settings.lastDir = StartPath
            My.Settings.Save()

        Catch ex As Exception
        End Try
    End Sub


    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Moves to the tray only when minimized with the tray option on, and NotifyIcon1_Click
        ' reverses this.
        If (Me.WindowState = FormWindowState.Minimized And My.Settings.minisystray = True) Then
            NotifyIcon1.Visible = True
            NotifyIcon1.Text = "Mach3 CNC Control"
            NotifyIcon1.Icon = Me.Icon
            NotifyIcon1.BalloonTipIcon = ToolTipIcon.Info
            NotifyIcon1.BalloonTipTitle = "Mach3 CNC Control"
            NotifyIcon1.BalloonTipText = My.Resources.Uyari3
            ' The value is the balloon's display timeout in milliseconds.
            NotifyIcon1.ShowBalloonTip(50000)
            Me.ShowInTaskbar = False
        End If

    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim Indexcombo As Integer = ComboBox1.SelectedIndex
        ' Relies on iplist being aligned with the combo box items, as built in MainForm_Load.
        Dim comboselected = iplist.Item(Indexcombo)
        Comp_ipaddress.Text = comboselected

        Dim gen = New QRCodeGenerator()
        ' Encodes the plain IPv4 string at error-correction level Q, and GetGraphic(6) draws each
        ' module 6 pixels wide.
        Dim data = gen.CreateQrCode(comboselected, QRCodeGenerator.ECCLevel.Q)
        Dim code = New QRCoder.QRCode(data)
        Dim img As Image = code.GetGraphic(6)
        Pic_code.Image = img
        My.Settings.netadapter = Indexcombo
        My.Settings.Save()
    End Sub

    Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click
        Me.ShowInTaskbar = True
        Me.WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False
    End Sub

    Private Sub Linkyazi_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Linkyazi.LinkClicked

        Dim psi As New ProcessStartInfo("https://www.cnc-remote.example/Mach3CNCControl")
        psi.UseShellExecute = True
        Process.Start(psi)

    End Sub

    Private Sub Run_start_CheckedChanged(sender As Object, e As EventArgs) Handles Run_start.CheckedChanged
        If Run_start.Checked = True Then
            Dim RegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            ' The executable path is wrapped in quotes so a startup folder containing spaces still
            ' launches.
            RegistryKey.SetValue(Application.ProductName, """" & Application.StartupPath & "\" & Application.ProductName & ".exe" & """")
            RegistryKey.Close()
        Else
            Dim RegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            ' Passing False means deleting a value that is already gone raises no error.
            RegistryKey.DeleteValue(Application.ProductName, False)
            RegistryKey.Close()
        End If
    End Sub

    Private Sub Minimize_start_CheckedChanged(sender As Object, e As EventArgs) Handles Minimize_start.CheckedChanged
        My.Settings.ministart = Minimize_start.Checked
        My.Settings.Save()
    End Sub

    Private Sub Minimizetray_CheckedChanged(sender As Object, e As EventArgs) Handles Minimizetray.CheckedChanged
        My.Settings.minisystray = Minimizetray.Checked
        My.Settings.Save()

    End Sub
    Private Sub SetProfile_Click(sender As Object, e As EventArgs) Handles SetProfile.Click
        SettingForm.Show()
        Me.Hide()
    End Sub

    Private Sub StartMachCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles StartMachCheckbox.CheckedChanged

        My.Settings.mach3startup = StartMachCheckbox.Checked
        My.Settings.Save()
    End Sub

    Private Sub StartMach3_Click(sender As Object, e As EventArgs) Handles StartMach3.Click
        Dim psi As New ProcessStartInfo
        psi.FileName = My.Settings.mach3dir + "\Mach3.exe"
        psi.WorkingDirectory = My.Settings.mach3dir
        psi.Arguments = " /p " & My.Settings.mach3profile
        Process.Start(psi)
    End Sub

    Private Sub PictureBox1_DoubleClick(sender As Object, e As EventArgs) Handles PictureBox1.DoubleClick
        WriteRuleFirewall()
    End Sub

    ''' <summary>
    ''' Adds this executable to the current firewall profile's allowed programs through late-bound
    ''' COM, returning True on success and False if any step throws.
    ''' </summary>
    Function WriteRuleFirewall()
        Try
            ' Firewall ayarları
            Dim ProfilManager As Object
            ProfilManager = CreateObject("HNetCfg.FwMgr").LocalPolicy.CurrentProfile

            Dim objApp As Object
            objApp = CreateObject("HNetCfg.FwAuthorizedApplication")
            objApp.ProcessImageFileName = Application.StartupPath & "\" & Application.ProductName & ".exe"
            objApp.Name = Application.ProductName
            objApp.Scope = 0
            objApp.IpVersion = 2
            objApp.Enabled = True

            ProfilManager.AuthorizedApplications.Add(objApp)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Priority of the message shown: a Modbus read error, then no connection, then Mach3 not
    ''' running, then the phone not connected, and otherwise the ready message.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Dim moderror As Boolean = False
        Dim Arsoftkapali As Boolean = False
        Dim Androidkapali As Boolean = False
        Dim ConnectDisconnect As Boolean = False
        Dim message As String

        Try
            If ModClient.Connected = True Then

                Dim machproc As Integer = Process.GetProcessesByName("Mach3").Count
                ' Each read asks for one register and takes element 0 of the returned array.
                Dim machreg As Integer = ModClient.ReadHoldingRegisters(10014, 1)(0)

                ' Any of registers 11000 to 11005 holding a positive value brings Mach3 forward.
                ' Several hits in one tick are harmless, because EnsureMach3Focus does nothing
                ' once the window is already in front.
                For i As Integer = 11000 To 11005

                    Dim NCcode1 As Integer = ModClient.ReadHoldingRegisters(i, 1)(0)

                    If NCcode1 > 0 Then
                        EnsureMach3Focus()
                    End If
                Next

                ' Mach3 counts as on only when its process exists and register 10014 is positive.
                If machproc > 0 And machreg > 0 Then
                    Artsoftimg.Image = My.Resources.artsoft
                    Arsoftkapali = False
                Else
                    Artsoftimg.Image = My.Resources.artsoftoff
                    Arsoftkapali = True
                End If


                Dim appregister As Integer = ModClient.ReadHoldingRegisters(11033, 1)(0)

                If appregister > 0 Then
                    Phoneimg.Image = My.Resources.android
                    Androidkapali = False
                Else
                    Phoneimg.Image = My.Resources.androidof
                    Androidkapali = True
                End If

            Else
                ConnectDisconnect = True
            End If
        Catch ex As Exception
            moderror = True

        End Try


        If moderror = True Then
            Msglabel.ForeColor = Color.Red
            message = My.Resources.Uyari4
        Else
            If ConnectDisconnect = True Then
                Msglabel.ForeColor = Color.Black
                message = My.Resources.Uyari2
            ElseIf Arsoftkapali = True Then
                Msglabel.ForeColor = Color.Red

                message = My.Resources.Uyari5
            ElseIf Androidkapali = True Then
                Msglabel.ForeColor = Color.Red
                message = My.Resources.Uyari6
            Else
                Msglabel.ForeColor = Color.Green
                message = My.Resources.Uyari7
            End If
        End If

        Msglabel.Text = message

        ' Checked on every tick so the Mach3 buttons follow profile changes made in SettingForm
        ' without reloading this form.
        If My.Settings.mach3profile = "" Then
            StartMach3.Enabled = False
            StartMachCheckbox.Enabled = False
        Else
            StartMach3.Enabled = True
            StartMachCheckbox.Enabled = True
        End If
    End Sub

    Private Sub EnsureMach3Focus()
        Try
            Dim proc = Process.GetProcessesByName("Mach3")
            If proc.Length > 0 Then
                Dim handle As IntPtr = proc(0).MainWindowHandle
                ' A zero handle means the first Mach3 process has no main window, and the
                ' foreground check avoids calling SetForegroundWindow when nothing would change.
                If handle <> IntPtr.Zero AndAlso Not GetForegroundWindow() = handle Then
                    SetForegroundWindow(handle)
                End If
            End If
        Catch ex As Exception
            ' sessiz geç
        End Try
    End Sub

    Private Async Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Clearing isRunning ends the client read loops after their current line, and stopping
            ' the listener unblocks AcceptTcpClient so ListenForClients can exit.
            isRunning = False
            ModClient.Disconnect()
            Try
                server?.Stop()
            Catch
            End Try

            Try
                ' The handler is Async Sub, so the closing event continues as soon as this Await
                ' starts, and the rest of the cleanup runs later on the UI thread.
                Await Task.Delay(250)
            Catch
            End Try

            SyncLock writerLock
                Try
                    writer?.Close()
                Catch
                End Try
                Try
                    reader?.Close()
                Catch
                End Try
                Try
                    client?.Close()
                Catch
                End Try
                writer = Nothing
                reader = Nothing
                client = Nothing
            End SyncLock

            Try
                If listenerThread IsNot Nothing AndAlso listenerThread.IsAlive Then
                    ' Waits at most 500 ms, and because the thread is a background thread it
                    ' cannot hold the process open.
                    listenerThread.Join(500)
                End If
            Catch
            End Try
        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
