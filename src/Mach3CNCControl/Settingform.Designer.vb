Namespace Mach3CNCControl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingForm))
        Me.ButtonMainScreen = New System.Windows.Forms.Button()
        Me.ButtonDirectory = New System.Windows.Forms.Button()
        Me.ProfileListBox = New System.Windows.Forms.ListBox()
        Me.SelectProfile = New System.Windows.Forms.Label()
        Me.LabelDirectory = New System.Windows.Forms.Label()
        Me.LabelProfile = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.PanelProfile = New System.Windows.Forms.Panel()
        Me.PanelSet = New System.Windows.Forms.Panel()
        Me.LabelRegeditText = New System.Windows.Forms.Label()
        Me.Linkyazi = New System.Windows.Forms.LinkLabel()
        Me.LabelConfigureText = New System.Windows.Forms.Label()
        Me.ButtonRegistrySet = New System.Windows.Forms.Button()
        Me.ButtonAutoConfigureSettings = New System.Windows.Forms.Button()
        Me.PanelProfile.SuspendLayout()
        Me.PanelSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonMainScreen
        '
        resources.ApplyResources(Me.ButtonMainScreen, "ButtonMainScreen")
        Me.ButtonMainScreen.Name = "ButtonMainScreen"
        Me.ButtonMainScreen.UseVisualStyleBackColor = True
        '
        'ButtonDirectory
        '
        resources.ApplyResources(Me.ButtonDirectory, "ButtonDirectory")
        Me.ButtonDirectory.Name = "ButtonDirectory"
        Me.ButtonDirectory.UseVisualStyleBackColor = True
        '
        'ProfileListBox
        '
        Me.ProfileListBox.FormattingEnabled = True
        resources.ApplyResources(Me.ProfileListBox, "ProfileListBox")
        Me.ProfileListBox.Name = "ProfileListBox"
        '
        'SelectProfile
        '
        resources.ApplyResources(Me.SelectProfile, "SelectProfile")
        Me.SelectProfile.Name = "SelectProfile"
        '
        'LabelDirectory
        '
        resources.ApplyResources(Me.LabelDirectory, "LabelDirectory")
        Me.LabelDirectory.Name = "LabelDirectory"
        '
        'LabelProfile
        '
        resources.ApplyResources(Me.LabelProfile, "LabelProfile")
        Me.LabelProfile.Name = "LabelProfile"
        '
        'PanelProfile
        '
        Me.PanelProfile.Controls.Add(Me.ProfileListBox)
        Me.PanelProfile.Controls.Add(Me.LabelProfile)
        Me.PanelProfile.Controls.Add(Me.SelectProfile)
        resources.ApplyResources(Me.PanelProfile, "PanelProfile")
        Me.PanelProfile.Name = "PanelProfile"
        '
        'PanelSet
        '
        Me.PanelSet.Controls.Add(Me.ButtonAutoConfigureSettings)
        Me.PanelSet.Controls.Add(Me.ButtonRegistrySet)
        Me.PanelSet.Controls.Add(Me.LabelRegeditText)
        Me.PanelSet.Controls.Add(Me.Linkyazi)
        Me.PanelSet.Controls.Add(Me.LabelConfigureText)
        resources.ApplyResources(Me.PanelSet, "PanelSet")
        Me.PanelSet.Name = "PanelSet"
        '
        'LabelRegeditText
        '
        resources.ApplyResources(Me.LabelRegeditText, "LabelRegeditText")
        Me.LabelRegeditText.Name = "LabelRegeditText"
        '
        'Linkyazi
        '
        resources.ApplyResources(Me.Linkyazi, "Linkyazi")
        Me.Linkyazi.Name = "Linkyazi"
        Me.Linkyazi.TabStop = True
        '
        'LabelConfigureText
        '
        resources.ApplyResources(Me.LabelConfigureText, "LabelConfigureText")
        Me.LabelConfigureText.Name = "LabelConfigureText"
        '
        'ButtonRegistrySet
        '
        resources.ApplyResources(Me.ButtonRegistrySet, "ButtonRegistrySet")
        Me.ButtonRegistrySet.Name = "ButtonRegistrySet"
        Me.ButtonRegistrySet.UseVisualStyleBackColor = True
        '
        'ButtonAutoConfigureSettings
        '
        resources.ApplyResources(Me.ButtonAutoConfigureSettings, "ButtonAutoConfigureSettings")
        Me.ButtonAutoConfigureSettings.Name = "ButtonAutoConfigureSettings"
        Me.ButtonAutoConfigureSettings.UseVisualStyleBackColor = True
        '
        'SettingForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelSet)
        Me.Controls.Add(Me.PanelProfile)
        Me.Controls.Add(Me.LabelDirectory)
        Me.Controls.Add(Me.ButtonDirectory)
        Me.Controls.Add(Me.ButtonMainScreen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "SettingForm"
        Me.PanelProfile.ResumeLayout(False)
        Me.PanelProfile.PerformLayout()
        Me.PanelSet.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonMainScreen As Button
    Friend WithEvents ButtonDirectory As Button
    Friend WithEvents ProfileListBox As ListBox
    Friend WithEvents SelectProfile As Label
    Friend WithEvents LabelDirectory As Label
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents PanelProfile As Panel
    Friend WithEvents PanelSet As Panel
    Friend WithEvents ButtonRegistrySet As Button
    Friend WithEvents ButtonAutoConfigureSettings As Button
    Friend WithEvents LabelConfigureText As Label
    Friend WithEvents Linkyazi As LinkLabel
    Friend WithEvents LabelProfile As Label
    Friend WithEvents LabelRegeditText As Label
End Class
End Namespace
