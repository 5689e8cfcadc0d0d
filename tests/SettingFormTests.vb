''' <summary>
''' Tests the settings window against a throwaway Mach3 folder: choosing a folder lists its XML
''' profiles by name, the chosen folder and profile survive reopening, and auto-configure backs up
''' the profile, patches its XML and copies plugin files. OpenSettings saves the folder and profile
''' before opening the window from the main form's button, so the window loads with them. Dialogs
''' are answered in the order they open through Harness's Answer, with Reply for a question and Pick
''' for a save or folder dialog, and Messages collects message texts and proposed file names for the
''' asserts.
''' </summary>
Public Class SettingFormTests
    Inherits Harness

    ''' <summary>
    ''' This is the text expected after "&lt;profile&gt;&lt;Preferences&gt;" once a profile is
    ''' patched, whether its elements were missing or present with other values.
    ''' </summary>
    Private Const Patched As String = "<TCPMODBUS>1</TCPMODBUS></Preferences><TCPModBusRUN><OnOff>1</OnOff></TCPModBusRUN><TCPModBus><IpString>127.0.0.1</IpString></TCPModBus><Brains><INPUT-110000.brn>1</INPUT-110000.brn><OUTPUT-10000.brn>1</OUTPUT-10000.brn></Brains></profile>"

    Private ReadOnly Property ProfilePath As String
        Get
            Return Path.Combine(Mach3Folder, "Mach3Mill.xml")
        End Get
    End Property

    ''' <summary>Saves the stand-in folder and its profile as chosen, then opens the settings window from the main window.</summary>
    Private Function OpenSettings(Optional profileXml As String = Nothing) As SettingForm
        ' The given XML replaces the profile copied in PrepareMachine.
        If profileXml IsNot Nothing Then File.WriteAllText(ProfilePath, profileXml)
        My.Settings.mach3dir = Mach3Folder
        My.Settings.mach3profile = "Mach3Mill"
        ' Saving lets the window, and any later Reload, read the folder and profile.
        My.Settings.Save()
        OpenMain().SetProfile.PerformClick()
        Return My.Forms.SettingForm
    End Function

    <Test>
    Public Sub ChosenFolderListsProfilesAndChosenProfileIsRemembered()
        ' A second profile file makes the list hold two names, shown without the .xml extension.
        File.WriteAllText(Path.Combine(Mach3Folder, "Plasma.xml"), "<profile/>")
        OpenMain().SetProfile.PerformClick()
        Dim settings As SettingForm = My.Forms.SettingForm
        Answer(AddressOf settings.ButtonDirectory.PerformClick, Pick(Mach3Folder))
        Assert.That(settings.ProfileListBox.Items, [Is].EquivalentTo({"Mach3Mill", "Plasma"}))
        ' Until a profile is chosen, only the profile panel shows.
        Assert.That(settings.PanelProfile.Visible And Not settings.PanelSet.Visible)
        settings.ProfileListBox.SelectedItem = "Plasma"
        Assert.That(settings.LabelProfile.Text = "Plasma" And settings.PanelSet.Visible)
        settings.Close()
        My.Settings.Reload()
        settings = My.Forms.SettingForm
        settings.Show()
        ' After a reload, a new window restores both the folder and the chosen profile.
        Assert.That({settings.LabelDirectory.Text, settings.ProfileListBox.SelectedItem}, [Is].EqualTo({Mach3Folder, "Plasma"}))
        Assert.That(settings.PanelSet.Visible)
        settings.Close()
        File.Delete(Path.Combine(Mach3Folder, "Plasma.xml"))
        settings = My.Forms.SettingForm
        settings.Show()
        ' When the chosen profile's file is gone, the reopened window selects nothing and hides
        ' the settings panel.
        Assert.That(settings.ProfileListBox.SelectedItem Is Nothing And Not settings.PanelSet.Visible)
        settings.ProfileListBox.SelectedItem = "Mach3Mill"
        Dim other As String = Directory.CreateDirectory(Mach3Folder & "2").FullName
        Answer(AddressOf settings.ButtonDirectory.PerformClick, Pick(other))
        ' Choosing an empty folder hides the settings panel but leaves the saved profile name
        ' unchanged.
        Assert.That(My.Settings.mach3profile = "Mach3Mill" And Not settings.PanelSet.Visible)
        settings.Close()
        Directory.Delete(other)
        settings = My.Forms.SettingForm
        settings.Show()
        ' The window still opens when the saved folder no longer exists, with an empty list.
        Assert.That(settings.Visible And settings.ProfileListBox.Items.Count = 0)
    End Sub

    <Test>
    Public Sub AutoConfigureIsRefusedWhileMach3Runs()
        Dim settings As SettingForm = OpenSettings()
        Dim original As String = File.ReadAllText(ProfilePath)
        StartMach3()
        Answer(AddressOf settings.ButtonAutoConfigureSettings.PerformClick)
        Assert.That(Messages, [Is].EqualTo({My.Resources.Uyari8}))
        ' The refusal message is the only dialog, and the profile stays byte for byte the same.
        Assert.That(File.ReadAllText(ProfilePath), [Is].EqualTo(original))
    End Sub

    <Test>
    Public Sub AutoConfigureBacksUpThenPatchesProfileAndCopiesPluginFiles()
        Dim settings As SettingForm = OpenSettings("<profile><Preferences></Preferences></profile>")
        Dim backup As String = Path.Combine(Mach3Folder, "backup.xml")
        Environment.CurrentDirectory = Mach3Folder ' as when started from the Run key
        ' The replies are used in order: Yes to the backup question, then the backup path in the
        ' save dialog.
        Answer(AddressOf settings.ButtonAutoConfigureSettings.PerformClick, Reply(DialogResult.Yes), Pick(backup))
        Dim question As String = My.Resources.Uyari10.Replace("XML", Mach3Folder & "\Mach3Mill.XML")
        ' The messages are the question naming the profile path, the save dialog's proposed name,
        ' and the final notice.
        Assert.That(Messages, [Is].EqualTo({question, "Mach3Mill.xml", My.Resources.Uyari11}))
        ' The backup holds the profile as it was before patching.
        Assert.That(File.ReadAllText(backup), [Is].EqualTo("<profile><Preferences></Preferences></profile>"))
        Assert.That(File.ReadAllText(ProfilePath), [Is].EqualTo("<profile><Preferences>" & Patched))
        For Each copied As String In {"macros/Mach3Mill/TCPModBus.cfg", "Brains/INPUT-110000.brn", "Brains/OUTPUT-10000.brn"}
            Assert.That(File.Exists(Path.Combine(Mach3Folder, copied)), copied)
        Next
    End Sub

    <Test>
    Public Sub AutoConfigureAnsweredNoPatchesWithoutBackup()
        Dim settings As SettingForm = OpenSettings()
        ' Answering No skips the save dialog; Skip(1) passes over the question.
        Answer(AddressOf settings.ButtonAutoConfigureSettings.PerformClick, Reply(DialogResult.No))
        Assert.That(Messages.Skip(1), [Is].EqualTo({My.Resources.Uyari11}))
        Assert.That(File.ReadAllText(ProfilePath), Does.Contain("<TCPMODBUS>1</TCPMODBUS>"))
    End Sub

    <Test>
    Public Sub PatchReplacesPresentElements()
        Dim settings As SettingForm = OpenSettings("<profile><Preferences><TCPMODBUS>0</TCPMODBUS></Preferences><TCPModBusRUN><OnOff>0</OnOff></TCPModBusRUN><TCPModBus><IpString>10.0.0.9</IpString></TCPModBus><Brains><Old.brn>1</Old.brn></Brains></profile>")
        Answer(AddressOf settings.SaveAllChanges)
        ' Present elements get the new values, and the old Brains entry is replaced.
        Assert.That(File.ReadAllText(ProfilePath), [Is].EqualTo("<profile><Preferences>" & Patched))
    End Sub

    <Test>
    Public Sub RegistryFixWritesUnicodeRegFileNamingMach3Exe()
        Dim settings As SettingForm = OpenSettings()
        ' The folder is changed after the window opens, so the button must read the setting when
        ' clicked.
        My.Settings.mach3dir = "C:\CNC\Mach3"
        Answer(AddressOf settings.ButtonRegistrySet.PerformClick)
        Dim regFile As String = Path.Combine(Path.GetTempPath(), "mach3_com_fix_temp.reg")
        ' The file starts with FF FE, the UTF-16 little-endian byte order mark.
        Assert.That(File.ReadAllBytes(regFile).Take(2), [Is].EqualTo(New Byte() {&HFF, &HFE}))
        ' Backslashes in the path are doubled, as .reg string values require.
        Assert.That(File.ReadAllText(regFile), Does.Contain("@=""C:\\CNC\\Mach3\\Mach3.exe"""))
        Assert.That(Messages.Single(), Does.StartWith("Kayıt defteri dosyası"))
    End Sub
End Class
