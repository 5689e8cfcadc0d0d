Namespace Mach3CNCControl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Comp_name = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Comp_ipaddress = New System.Windows.Forms.Label()
        Me.Msglabel = New System.Windows.Forms.Label()
        Me.Linkyazi = New System.Windows.Forms.LinkLabel()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Run_start = New System.Windows.Forms.CheckBox()
        Me.Minimize_start = New System.Windows.Forms.CheckBox()
        Me.Minimizetray = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.StartMach3 = New System.Windows.Forms.Button()
        Me.Artsoftimg = New System.Windows.Forms.PictureBox()
        Me.Phoneimg = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Pic_code = New System.Windows.Forms.PictureBox()
        Me.SetProfile = New System.Windows.Forms.Button()
        Me.StartMachCheckbox = New System.Windows.Forms.CheckBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.Artsoftimg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Phoneimg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic_code, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Comp_name
        '
        resources.ApplyResources(Me.Comp_name, "Comp_name")
        Me.Comp_name.ForeColor = System.Drawing.Color.Crimson
        Me.Comp_name.Name = "Comp_name"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Comp_ipaddress
        '
        resources.ApplyResources(Me.Comp_ipaddress, "Comp_ipaddress")
        Me.Comp_ipaddress.ForeColor = System.Drawing.Color.Crimson
        Me.Comp_ipaddress.Name = "Comp_ipaddress"
        '
        'Msglabel
        '
        resources.ApplyResources(Me.Msglabel, "Msglabel")
        Me.Msglabel.Name = "Msglabel"
        '
        'Linkyazi
        '
        resources.ApplyResources(Me.Linkyazi, "Linkyazi")
        Me.Linkyazi.Name = "Linkyazi"
        Me.Linkyazi.TabStop = True
        '
        'NotifyIcon1
        '
        resources.ApplyResources(Me.NotifyIcon1, "NotifyIcon1")
        '
        'Run_start
        '
        resources.ApplyResources(Me.Run_start, "Run_start")
        Me.Run_start.Name = "Run_start"
        Me.Run_start.UseVisualStyleBackColor = True
        '
        'Minimize_start
        '
        resources.ApplyResources(Me.Minimize_start, "Minimize_start")
        Me.Minimize_start.Name = "Minimize_start"
        Me.Minimize_start.UseVisualStyleBackColor = True
        '
        'Minimizetray
        '
        resources.ApplyResources(Me.Minimizetray, "Minimizetray")
        Me.Minimizetray.Name = "Minimizetray"
        Me.Minimizetray.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'StartMach3
        '
        resources.ApplyResources(Me.StartMach3, "StartMach3")
        Me.StartMach3.Name = "StartMach3"
        Me.StartMach3.UseVisualStyleBackColor = True
        '
        'Artsoftimg
        '
        resources.ApplyResources(Me.Artsoftimg, "Artsoftimg")
        Me.Artsoftimg.Name = "Artsoftimg"
        Me.Artsoftimg.TabStop = False
        '
        'Phoneimg
        '
        resources.ApplyResources(Me.Phoneimg, "Phoneimg")
        Me.Phoneimg.Name = "Phoneimg"
        Me.Phoneimg.TabStop = False
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Pic_code
        '
        resources.ApplyResources(Me.Pic_code, "Pic_code")
        Me.Pic_code.Name = "Pic_code"
        Me.Pic_code.TabStop = False
        '
        'SetProfile
        '
        resources.ApplyResources(Me.SetProfile, "SetProfile")
        Me.SetProfile.Name = "SetProfile"
        Me.SetProfile.UseVisualStyleBackColor = True
        '
        'StartMachCheckbox
        '
        resources.ApplyResources(Me.StartMachCheckbox, "StartMachCheckbox")
        Me.StartMachCheckbox.Name = "StartMachCheckbox"
        Me.StartMachCheckbox.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.DropDownWidth = 205
        resources.ApplyResources(Me.ComboBox1, "ComboBox1")
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.TabStop = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'MainForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.StartMachCheckbox)
        Me.Controls.Add(Me.SetProfile)
        Me.Controls.Add(Me.StartMach3)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Minimizetray)
        Me.Controls.Add(Me.Minimize_start)
        Me.Controls.Add(Me.Run_start)
        Me.Controls.Add(Me.Artsoftimg)
        Me.Controls.Add(Me.Phoneimg)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Linkyazi)
        Me.Controls.Add(Me.Msglabel)
        Me.Controls.Add(Me.Comp_ipaddress)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Comp_name)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Pic_code)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        CType(Me.Artsoftimg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Phoneimg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic_code, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Pic_code As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Comp_name As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Comp_ipaddress As Label
    Friend WithEvents Msglabel As Label
    Friend WithEvents Linkyazi As LinkLabel
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Run_start As CheckBox
    Friend WithEvents Minimize_start As CheckBox
    Friend WithEvents Minimizetray As CheckBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Label2 As Label
    Friend WithEvents Artsoftimg As PictureBox
    Friend WithEvents Phoneimg As PictureBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents StartMach3 As Button
    Friend WithEvents SetProfile As Button
    Friend WithEvents StartMachCheckbox As CheckBox
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Label6 As Label
End Class
End Namespace
