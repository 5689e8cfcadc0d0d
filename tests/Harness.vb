' Test helpers: a fresh machine for each test (settings, Run key, a copy of the Mach3 stand-in
' folder), answers to the modal dialogs the forms open, and peers for the program's two servers.
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

<Assembly: Apartment(ApartmentState.STA)>

Public MustInherit Class Harness
    ''' <summary>
    ''' These flags reach private as well as public instance members, so the reflection helpers
    ''' below can call event handlers and read fields the forms do not expose.
    ''' </summary>
    Protected Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Protected Const RunKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
    Protected Const Product As String = "Mach3CNCControl"
    Protected StandIn As String
    Protected Mach3Folder As String
    Protected Messages As List(Of String)
    Protected Output As StringWriter
    ''' <summary>
    ''' The phone connection is kept across calls to Phone within one test, so the server sees one
    ''' phone throughout; CloseAll closes it.
    ''' </summary>
    Private phoneClient As TcpClient

    <SetUp>
    Public Sub PrepareMachine()
        Environment.CurrentDirectory = TestContext.CurrentContext.TestDirectory
        ' The Run key must exist before tests open it to read the value the form writes there.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RunKey).Close()
        My.Settings.Reset()
        StandIn = Path.GetFullPath("../../../../stubs/Mach3/bin")
        ' Each test gets a random temporary parent folder, so tests never share a Mach3 folder and
        ' CloseAll can delete the whole parent.
        Mach3Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "Mach3")
        Directory.CreateDirectory(Path.Combine(Mach3Folder, "macros", "Mach3Mill"))
        File.Copy(Path.Combine(StandIn, "Mach3Mill.xml"), Path.Combine(Mach3Folder, "Mach3Mill.xml"))
        Messages = New List(Of String)
        Output = New StringWriter
        ' Stubs such as ScriptObject and FwAuthorizedApplications write to the console from
        ' whichever thread calls them, so the captured writer is synchronized to keep concurrent
        ' lines whole.
        Console.SetOut(TextWriter.Synchronized(Output))
    End Sub

    <TearDown>
    Public Sub CloseAll()
        phoneClient?.Close()
        phoneClient = Nothing
        ' OrderBy puts False before True, so every other form, such as a settings window, closes
        ' before MainForm; ToList takes a copy because closing forms changes OpenForms.
        For Each form As Form In Application.OpenForms.Cast(Of Form).OrderBy(Function(f) TypeOf f Is MainForm).ToList()
            form.Close()
        Next
        Application.DoEvents() ' lets the closing handlers finish before the next test opens its forms
        For Each mach3 As Process In Process.GetProcessesByName("Mach3")
            mach3.Kill()
            mach3.WaitForExit()
        Next
        ' Console output goes back to real standard output, so later writes do not land in this
        ' test's StringWriter.
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        Directory.Delete(Path.GetDirectoryName(Mach3Folder), True)
    End Sub

    Protected Function OpenMain() As MainForm
        Dim form As MainForm = My.Forms.MainForm
        ' Show runs inside Answer, so a message box that the form opens while loading is answered
        ' and its text recorded.
        Answer(AddressOf form.Show)
        Return form
    End Function

    Protected Shared Sub Reopen(form As Form)
        form.Close()
        ' Reload drops the in-memory settings and rereads the saved ones, so the next form sees
        ' only what was saved.
        My.Settings.Reload()
    End Sub

    ''' <summary>Runs action; each message box it opens is noted in Messages, and each dialog is answered by the next reply, or OK.</summary>
    Protected Sub Answer(action As Action, ParamArray replies() As Func(Of Form, DialogResult))
        Dim pending As New Queue(Of Func(Of Form, DialogResult))(replies)
        ' A Windows Forms timer ticks on the UI thread's message loop, which keeps running while
        ' the action is blocked in a modal dialog, so it can answer that dialog.
        Dim poll As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler poll.Tick,
            Sub()
                ' Only dialogs still without a result are taken, so one that was answered but has
                ' not closed yet is not answered again on the next tick.
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible AndAlso f.DialogResult = DialogResult.None).ToList()
                    ' A dialog that carries the private msgbox_text field is treated as a message
                    ' box and its text is recorded; other dialogs add nothing here.
                    Dim text As Object = dialog.GetType().GetField("msgbox_text", Flags)?.GetValue(dialog)
                    If text IsNot Nothing Then Messages.Add(text)
                    ' Replies are used in order across all ticks, so the first dialog gets the
                    ' first reply, the second the second, and any further dialog gets OK.
                    Dim result As DialogResult = If(pending.Count > 0, pending.Dequeue()(dialog), DialogResult.OK)
                    ' A reply of None leaves the result untouched, as Pick does when it has
                    ' pressed the dialog's own button.
                    If result <> DialogResult.None Then dialog.DialogResult = result
                Next
            End Sub
        poll.Start()
        Try
            action()
        Finally
            ' The timer is disposed even when the action throws, so leftover replies never answer
            ' dialogs in later steps.
            poll.Dispose()
        End Try
    End Sub

    Protected Shared Function Reply(result As DialogResult) As Func(Of Form, DialogResult)
        Return Function(dialog) result
    End Function

    ''' <summary>Chooses the path in a file or folder dialog and presses its OK button; a file dialog's proposed name is noted in Messages.</summary>
    Protected Function Pick(chosen As String) As Func(Of Form, DialogResult)
        Return Function(dialog)
                   ' The dialog form's private owner field holds the FileDialog or
                   ' FolderBrowserDialog component that opened it.
                   Dim owner As Object = dialog.GetType().GetField("owner", Flags).GetValue(dialog)
                   If TypeOf owner Is FolderBrowserDialog Then
                       owner.SelectedPath = chosen
                       Return DialogResult.OK
                   End If
                   ' The proposed file name is recorded before it is overwritten, so a test can
                   ' check the name the form suggested.
                   Messages.Add(owner.FileName)
                   CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(owner), ComboBox).Text = chosen
                   ' Invoking the open/save handler leaves it to the dialog's own logic to accept
                   ' the typed path, which is why None is returned.
                   GetType(FileDialog).GetMethod("OnClickOpenSaveButton", Flags).Invoke(owner, {Nothing, EventArgs.Empty})
                   Return DialogResult.None
               End Function
    End Function

    Protected Sub StartMach3()
        Process.Start(Path.Combine(StandIn, "Mach3.exe"))
        WaitForMach3()
    End Sub

    Protected Shared Sub WaitForMach3()
        WaitFor(Function() Process.GetProcessesByName("Mach3").Length > 0)
    End Sub

    Protected Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The loop pumps messages for up to 10 seconds, so UI-thread work such as timer ticks and
        ' window state changes can make the condition true.
        While Not condition() AndAlso watch.ElapsedMilliseconds < 10000
            Application.DoEvents()
            Thread.Sleep(50)
        End While
        ' The condition is checked once more after the loop, so it still passes if it became true
        ' at the deadline.
        Assert.That(condition(), "timed out")
    End Sub

    Protected Shared Function Invoke(target As Object, method As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(method, Flags).Invoke(target, args)
    End Function

    ''' <summary>
    ''' The client is returned as Object; callers use its members late-bound.
    ''' </summary>
    Protected Shared Function ModClientOf(form As MainForm) As Object
        Return form.GetType().GetField("ModClient", Flags).GetValue(form)
    End Function

    ''' <summary>
    ''' The form's timer handler runs once, synchronously, so a test does not wait for the timer to
    ''' fire.
    ''' </summary>
    Protected Shared Sub Tick(form As MainForm)
        Invoke(form, "Timer1_Tick", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Sends one Modbus TCP request to port 502 as a peer and returns the reply's PDU.</summary>
    Protected Shared Function Modbus(ParamArray pdu() As Byte) As Byte()
        Using peer As New TcpClient("127.0.0.1", 502)
            ' The frame uses transaction 7, protocol 0, a length that counts the unit byte plus
            ' the PDU, and unit 1; for example, SetRegister(100, 9) sends the PDU {6,0,100,0,9},
            ' whose length byte is 6.
            Dim frame As Byte() = New Byte() {0, 7, 0, 0, 0, CByte(pdu.Length + 1), 1}.Concat(pdu).ToArray()
            peer.GetStream().Write(frame, 0, frame.Length)
            ' 260 bytes hold the largest Modbus TCP frame: the 7-byte header plus up to 253 PDU
            ' bytes.
            Dim received(259) As Byte
            Dim length As Integer = peer.GetStream().Read(received, 0, received.Length)
            ' The 7 header bytes are dropped, so the caller gets the function code and data only.
            Return received.Skip(7).Take(length - 7).ToArray()
        End Using
    End Function

    Protected Shared Sub SetRegister(address As Integer, value As Integer)
        ' The high byte of the value is always 0, so the value must lie between 0 and 255, which
        ' CByte enforces by throwing outside that range.
        Modbus(6, CByte(address >> 8), CByte(address And 255), 0, CByte(value))
    End Sub

    ''' <summary>Sends lines to the file-browser port on one connection, as the phone does, and returns the list up to END_OF_LIST.</summary>
    Protected Function Phone(ParamArray lines() As String) As List(Of String)
        ' The 5-second receive timeout makes ReadLine throw instead of hanging when the server
        ' never sends END_OF_LIST.
        If phoneClient Is Nothing Then phoneClient = New TcpClient("127.0.0.1", 24542) With {.ReceiveTimeout = 5000}
        Dim reader As New StreamReader(phoneClient.GetStream())
        Dim writer As New StreamWriter(phoneClient.GetStream())
        For Each line As String In lines
            writer.WriteLine(line)
        Next
        writer.Flush()
        Dim listed As New List(Of String)
        Dim item As String = reader.ReadLine()
        ' A null line, meaning the server closed the connection, also ends the list.
        While item IsNot Nothing AndAlso item <> "END_OF_LIST"
            listed.Add(item)
            item = reader.ReadLine()
        End While
        Return listed
    End Function

    Protected Function OutputLines() As String()
        ' Lines are split on LF and empty entries are dropped, so the trailing newline does not
        ' produce an empty last line.
        Return Output.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Class
