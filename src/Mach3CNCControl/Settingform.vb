Imports System.IO
Imports System.Collections.ObjectModel

Namespace Mach3CNCControl
''' <summary>
''' Settings window. The chosen folder and profile persist in My.Settings and are restored on the
''' next open.
''' </summary>
Public Class SettingForm
    'Load İşlemleri
    Dim isLoading As Boolean = True
    Public Sub New()
        InitializeComponent() 'Yeni konfigurasyon sayfasını sistem bileşenleri ile başlatır
    End Sub
    ''' <summary>
    ''' Setting SelectedItem here raises SelectedIndexChanged, so isLoading stays True until the end
    ''' to keep that handler from saving again.
    ''' </summary>
    Private Sub SettingForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Mach3Dir klasörü seçili ise onları yükle
        If My.Settings.mach3dir <> "" AndAlso Directory.Exists(My.Settings.mach3dir) Then
            'Bir önceki seçilen yol; MySetting dosyasından okunup yükleniyor.
            LabelDirectory.Text = My.Settings.mach3dir
            'önceki seçilen yoldaki xml dosyaları okuna okuna liste kutusu dolduruluyor
            Dim xmlFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(My.Settings.mach3dir, FileIO.SearchOption.SearchTopLevelOnly, "*.xml")
            For Each foundFile As String In xmlFiles
                ' List items hold bare profile names, and later code appends ".xml" to rebuild the
                ' file path.
                Dim target As String = Replace(System.IO.Path.GetFileName(foundFile), ".xml", "", Compare:=CompareMethod.Text)
                ProfileListBox.Items.Add(target)
            Next
            'liste dolduruluyor
            PanelProfile.Visible = True
        End If

        'Mach3Profile klasörü dolu ise . . 
        If My.Settings.mach3profile <> "" Then
            ' A saved profile that is no longer in the folder is not restored, and the patch panel
            ' stays hidden.
            If ProfileListBox.Items.Contains(My.Settings.mach3profile) Then
                ProfileListBox.SelectedItem = My.Settings.mach3profile
                LabelProfile.Text = My.Settings.mach3profile
                PanelSet.Visible = True
            End If
        End If

        ' The link covers only the first 39 characters of the label text.
        Linkyazi.Links.Add(0, 39, "https://cnc-tools.example/Mach3CNCControl")

        'yükleme yapması engellenir
        isLoading = False

    End Sub

    Private Sub ProfileListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ProfileListBox.SelectedIndexChanged
        If Not isLoading AndAlso ProfileListBox.SelectedIndex <> -1 Then
            'Seçilen Profil ismini al
            Dim selectedProfile As String = ProfileListBox.Text
            ' Seçilen profili göster
            LabelProfile.Text = selectedProfile
            'Seçilen Profil ismini, MY Settings'e kaydet
            My.Settings.mach3profile = selectedProfile
            My.Settings.Save()
            PanelSet.Visible = True
        End If
    End Sub


    Private Sub ButtonDirectory_Click(sender As Object, e As EventArgs) Handles ButtonDirectory.Click
        Dim df As New FolderBrowserDialog With {
            .ShowNewFolderButton = False
        } 'klasör seçme penceresi oluştur 

        ' On cancel, the list, the labels and the saved folder stay unchanged.
        If df.ShowDialog = DialogResult.OK Then
            ' Listeyi de temizle ki tekrar ayrı dizinler eklensin.
            ProfileListBox.Items.Clear() 'Listenin tamamını temizler
            PanelSet.Visible = False ' until a profile of the new folder is chosen

            Dim Directory As String = df.SelectedPath 'seçilen klasör yolunu değişken dosya yoluna at 

            'Seçilen yolda bir xml dosyası yükleniyor . .
            Dim xmlFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Directory, FileIO.SearchOption.SearchTopLevelOnly, "*.xml")

            'Bulunan xmlFiles içerisinden tek tek bulunanları gez
            For Each foundFile As String In xmlFiles

                'içerisinden .xml harflerini sil
                Dim target As String = Replace(System.IO.Path.GetFileName(foundFile), ".xml", "", Compare:=CompareMethod.Text)

                'Add it to the ListBox
                ProfileListBox.Items.Add(target)

            Next

            'Seçilen klasörü dosya yoluna yazdır. 
            LabelDirectory.Text = Directory

            'Seçilen klasörü My.Settings'e kaydet
            My.Settings.mach3dir = Directory
            My.Settings.Save()

            PanelProfile.Visible = True 'görünür yap

        End If


    End Sub
    ''' <summary>
    ''' Nothing is read or written while any process named Mach3 is running.
    ''' </summary>
    Private Sub AutoConfigureSettings_Click(sender As Object, e As EventArgs) Handles ButtonAutoConfigureSettings.Click
        ' -- Kontrol Et: Mach3.exe Çalışıyor mu? --
        Dim mach3Processes = Process.GetProcessesByName("Mach3")
        If mach3Processes.Count > 0 Then
            MessageBox.Show(My.Resources.Uyari8)
            Return ' Programı çalışır durumda bırak
        End If

        'Profil dizini ile profil adını al
        Dim dir As String = LabelDirectory.Text
        ' Paths are built from the labels, which are set together with the saved settings.
        Dim profile As String = LabelProfile.Text

        ' The word "XML" in the prompt becomes the full profile path, for example
        ' C:\Mach3\Mill.XML. Yes offers a backup first, and No patches directly.
        If MsgBox(My.Resources.Uyari10.Replace("XML", dir + "\" + profile + ".XML"), MsgBoxStyle.YesNo, My.Resources.Uyari9) = vbYes Then


            'Open save/save as dialog box
            SaveFileDialog1.AddExtension = True
            SaveFileDialog1.FileName = profile + ".xml"
            SaveFileDialog1.DefaultExt = "xml"
            SaveFileDialog1.Filter = "XML files (*.xml)|*.xml"
            SaveFileDialog1.OverwritePrompt = True

            'Bu dosyayı yedekleyeyim.
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                ' Overwrite is passed because the dialog already asked about replacing an existing
                ' file.
                File.Copy(dir + "\" + profile + ".xml", SaveFileDialog1.FileName, True)
            End If

            ' Runs even when the backup dialog was cancelled.
            SaveAllChanges()

        Else
            'Do not save original file
            SaveAllChanges()

        End If
    End Sub

    ''' <summary>
    ''' The plugin files are copied from the program's folder. The
    ''' macros\&lt;profile&gt; folder must already exist, or File.Copy throws after the XML has been
    ''' rewritten.
    ''' </summary>
    Sub SaveAllChanges()
        'mach3 directory

        'HangiProfil Ad + yolu+ Dosya yolu sınıf 
        Dim dir As String = LabelDirectory.Text
        ' Presence is tested case-sensitively on the original text. A missing element is inserted
        ' before every "</profile>". If that tag is absent, nothing is added and no error is
        ' shown.
        Dim profile As String = LabelProfile.Text

        'XML dosyanızı oku
        Dim Content As String = My.Computer.FileSystem.ReadAllText(dir + "\" + profile + ".xml")

        ' Değiştirilecek metinler
        Dim StringTCPMODBUS As Integer = InStr(Content, "<TCPMODBUS>", CompareMethod.Binary)
        Dim StringTCPModBusRUN As Integer = InStr(Content, "<TCPModBusRUN>", CompareMethod.Binary)
        ' This matches only when <IpString> directly follows <TCPModBus>, with no whitespace
        ' between them.
        Dim StringTCPModBusIp As Integer = InStr(Content, "<TCPModBus><IpString>", CompareMethod.Binary)
        ' An existing Brains block is replaced whole, which drops any other entries. Because "."
        ' skips line breaks, an empty element or a block spanning lines stays as is.
        Dim StringBrains As Integer = InStr(Content, "<Brains>", CompareMethod.Binary)

        'TCPMODBUS
        If StringTCPMODBUS > 0 Then
            ' TCPMODBUS etiketi zaten mevcutsa
            Content = System.Text.RegularExpressions.Regex.Replace(Content, "<TCPMODBUS>(.+?)<\/TCPMODBUS>", "<TCPMODBUS>1</TCPMODBUS>")
        Else
            ' </TCPMODBUS> etiketi yoksa </Preferences> etiketinden hemen önce ekleyin
            Content = Content.Replace("</Preferences>", "<TCPMODBUS>1</TCPMODBUS></Preferences>")
        End If

        'TCPModBusRUN
        If StringTCPModBusRUN > 0 Then
            ' TCPModBusRUN etiketi zaten mevcutsa
            Content = System.Text.RegularExpressions.Regex.Replace(Content, "<TCPModBusRUN><OnOff>(.+?)</OnOff></TCPModBusRUN>", "<TCPModBusRUN><OnOff>1</OnOff></TCPModBusRUN>")
        Else
            ' </TCPModBusRUN> etiketi yoksa </profile> etiketinden hemen önce ekleyin
            Content = Content.Replace("</profile>", "<TCPModBusRUN><OnOff>1</OnOff></TCPModBusRUN></profile>")
        End If

        'TCPModBus
        If StringTCPModBusIp > 0 Then
            ' TCPModBusdegeri etiketi zaten mevcutsa
            Content = System.Text.RegularExpressions.Regex.Replace(Content, "<TCPModBus><IpString>(.+?)</IpString></TCPModBus>", "<TCPModBus><IpString>127.0.0.1</IpString></TCPModBus>")
        Else
            ' </TCPModBusdegeri etiketi yoksa </profile> etiketinden hemen önce ekleyin
            Content = Content.Replace("</profile>", "<TCPModBus><IpString>127.0.0.1</IpString></TCPModBus></profile>")
        End If

        'Brains
        If StringBrains > 0 Then
            ' Brains etiketi zaten mevcutsa
            Content = System.Text.RegularExpressions.Regex.Replace(Content, "<Brains>(.+?)<\/Brains>", "<Brains><INPUT-110000.brn>1</INPUT-110000.brn><OUTPUT-10000.brn>1</OUTPUT-10000.brn></Brains>")
        Else
            ' </Brains> etiketi yoksa </profile> etiketinden hemen önce ekleyin
            Content = Content.Replace("</profile>", "<Brains><INPUT-110000.brn>1</INPUT-110000.brn><OUTPUT-10000.brn>1</OUTPUT-10000.brn></Brains></profile>")
        End If


        ' Güncellenmiş içeriği geri yaz . . .  mach3dir + profilename + .xml dosyasına + Content (değiştirilmiş hali )
        My.Computer.FileSystem.WriteAllText(dir + "\" + profile + ".xml", Content, False) 'append False: dosyanın üzerine yazar

        'conf dosyasını yaz .
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfigurationFiles\TCPModBus.cfg"), dir + "\macros\" + profile + "\TCPModBus.cfg", True)

        'Brains dosyasını yaz.
        My.Computer.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BrainFiles"), dir + "\Brains", True)

        'Ayar tamamlandı, yeniden başlatmalı mısın?
        MessageBox.Show(My.Resources.Uyari11, My.Resources.Uyari9)

    End Sub
    Private Sub RegistrySet_Click(sender As Object, e As EventArgs) Handles ButtonRegistrySet.Click
        DinamikKayitDosyasiOlusturVeYukle(My.Settings.mach3dir)
    End Sub
    Sub DinamikKayitDosyasiOlusturVeYukle(mach3Yolu As String)
        ' .reg string values escape backslashes, so C:\Mach3 becomes C:\\Mach3\\Mach3.exe.
        Dim binPath As String = mach3Yolu.Replace("\", "\\") + "\\Mach3.exe" ' "\" karakterini "\\" ile değiştiriyoruz.

        ' Kayıt defteri dosyasını oluştur
        Dim regFileContent As String = $"Windows Registry Editor Version 5.00

[HKEY_CLASSES_ROOT\CLSID\{{CA7992B2-2653-4342-8061-D7D385C07809}}]
@=""Mach4.Document""

[HKEY_CLASSES_ROOT\CLSID\{{CA7992B2-2653-4342-8061-D7D385C07809}}\InprocHandler32]
@=""ole32.dll""

[HKEY_CLASSES_ROOT\CLSID\{{CA7992B2-2653-4342-8061-D7D385C07809}}\LocalServer32]
@=""{binPath}""

[HKEY_CLASSES_ROOT\CLSID\{{CA7992B2-2653-4342-8061-D7D385C07809}}\ProgID]
@=""Mach4.Document""

[HKEY_CLASSES_ROOT\Mach4.Document]
@=""Mach4.Document""

[HKEY_CLASSES_ROOT\Mach4.Document\CLSID]
@=""{{CA7992B2-2653-4342-8061-D7D385C07809}}"""

        ' Dosyayı yaz ve kullanıcıya göster
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "mach3_com_fix_temp.reg")

        ' The file is written as UTF-16, the encoding the "Version 5.00" header expects.
        ' Process.Start opens it through the .reg association, which asks before merging.
        Try
            ' Uygulamanın zaten bu dosyayı oluşturmuş olabileceğinden üzerine yaz.
            System.IO.File.WriteAllText(path, regFileContent, System.Text.Encoding.Unicode)

            ' .reg dosyasını başlat. Kullanıcıya .reg ile kayıt defterine ekleme önerisi sunulacak.
            Process.Start(path)
        Catch ex As Exception
            MessageBox.Show(String.Format("Kayıt defteri dosyası oluşturulurken veya başlatılırken hata oluştu: {0}", ex.Message), "Kritik Hata")
        End Try

    End Sub


    ''' <summary>
    ''' Every close path shows the main form again, including the title-bar close.
    ''' </summary>
    Private Sub SettingForm_Closing(Sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MainForm.Show()
    End Sub
    ''' <summary>
    ''' The Closing handler calls Show again, which has no effect on a form that is already visible.
    ''' </summary>
    Private Sub ButtonMainScreen_Click(sender As Object, e As EventArgs) Handles ButtonMainScreen.Click
        'Ana formu göster. Böylece şu anki Setup kapansa da ana sayfa açık kalsın.

        'Ana formu göster
        MainForm.Show()

        'SettingForm'u kapat
        Me.Close()

    End Sub
End Class
End Namespace
