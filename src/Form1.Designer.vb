<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.rtb_Log = New System.Windows.Forms.RichTextBox()
        Me.btnSPSelect = New System.Windows.Forms.Button()
        Me.txt_SoftProSelectDirectory = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.cb_BackupSoftPro = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btn_Close = New System.Windows.Forms.Button()
        Me.btn_Uninstall = New System.Windows.Forms.Button()
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rtb_Log
        '
        Me.rtb_Log.Location = New System.Drawing.Point(12, 58)
        Me.rtb_Log.Name = "rtb_Log"
        Me.rtb_Log.Size = New System.Drawing.Size(701, 488)
        Me.rtb_Log.TabIndex = 0
        Me.rtb_Log.Text = ""
        '
        'btnSPSelect
        '
        Me.btnSPSelect.Location = New System.Drawing.Point(458, 2)
        Me.btnSPSelect.Name = "btnSPSelect"
        Me.btnSPSelect.Size = New System.Drawing.Size(49, 23)
        Me.btnSPSelect.TabIndex = 17
        Me.btnSPSelect.Text = "Select"
        Me.btnSPSelect.UseVisualStyleBackColor = True
        '
        'txt_SoftProSelectDirectory
        '
        Me.txt_SoftProSelectDirectory.Location = New System.Drawing.Point(97, 3)
        Me.txt_SoftProSelectDirectory.Name = "txt_SoftProSelectDirectory"
        Me.txt_SoftProSelectDirectory.Size = New System.Drawing.Size(355, 20)
        Me.txt_SoftProSelectDirectory.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "SoftPro Directory:"
        '
        'cb_BackupSoftPro
        '
        Me.cb_BackupSoftPro.AutoSize = True
        Me.cb_BackupSoftPro.Checked = True
        Me.cb_BackupSoftPro.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cb_BackupSoftPro.Location = New System.Drawing.Point(513, 8)
        Me.cb_BackupSoftPro.Name = "cb_BackupSoftPro"
        Me.cb_BackupSoftPro.Size = New System.Drawing.Size(63, 17)
        Me.cb_BackupSoftPro.TabIndex = 24
        Me.cb_BackupSoftPro.Text = "Backup"
        Me.cb_BackupSoftPro.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'btn_Close
        '
        Me.btn_Close.Location = New System.Drawing.Point(398, 29)
        Me.btn_Close.Name = "btn_Close"
        Me.btn_Close.Size = New System.Drawing.Size(49, 23)
        Me.btn_Close.TabIndex = 27
        Me.btn_Close.Text = "Close"
        Me.btn_Close.UseVisualStyleBackColor = True
        '
        'btn_Uninstall
        '
        Me.btn_Uninstall.Enabled = False
        Me.btn_Uninstall.Location = New System.Drawing.Point(294, 29)
        Me.btn_Uninstall.Name = "btn_Uninstall"
        Me.btn_Uninstall.Size = New System.Drawing.Size(98, 23)
        Me.btn_Uninstall.TabIndex = 26
        Me.btn_Uninstall.Text = "Uninstall"
        Me.btn_Uninstall.UseVisualStyleBackColor = True
        '
        'btnInstall
        '
        Me.btnInstall.Location = New System.Drawing.Point(12, 29)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(276, 23)
        Me.btnInstall.TabIndex = 19
        Me.btnInstall.Text = "Install MiveNix SoftPro Addin"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(725, 558)
        Me.Controls.Add(Me.btnSPSelect)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.txt_SoftProSelectDirectory)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cb_BackupSoftPro)
        Me.Controls.Add(Me.rtb_Log)
        Me.Controls.Add(Me.btn_Uninstall)
        Me.Controls.Add(Me.btn_Close)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "MiveNix SoftPro Addin Installer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rtb_Log As RichTextBox
    Friend WithEvents btnSPSelect As Button
    Friend WithEvents txt_SoftProSelectDirectory As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cb_BackupSoftPro As CheckBox
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents Timer1 As Timer
    Friend WithEvents btn_Close As Button
    Friend WithEvents btn_Uninstall As Button
    Friend WithEvents btnInstall As Button
End Class
