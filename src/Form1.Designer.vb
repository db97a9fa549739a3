<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmIpAddr = New System.Windows.Forms.TextBox
        Me.label6 = New System.Windows.Forms.Label
        Me.AesIpAddr = New System.Windows.Forms.TextBox
        Me.label5 = New System.Windows.Forms.Label
        Me.password = New System.Windows.Forms.TextBox
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.extension = New System.Windows.Forms.TextBox
        Me.recordingPassword = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.recordingExtension = New System.Windows.Forms.TextBox
        Me.recordButton = New System.Windows.Forms.Button
        Me.registerButton = New System.Windows.Forms.Button
        Me.label7 = New System.Windows.Forms.Label
        Me.label8 = New System.Windows.Forms.Label
        Me.label9 = New System.Windows.Forms.Label
        Me.recordedFileName = New System.Windows.Forms.TextBox
        Me.playRecordingButton = New System.Windows.Forms.Button
        Me.fileNameToBePlayed = New System.Windows.Forms.TextBox
        Me.label10 = New System.Windows.Forms.Label
        Me.RecordtoPcCheckBox = New System.Windows.Forms.CheckBox
        Me.recordedFileSizeLabel = New System.Windows.Forms.Label
        Me.recordedFileSizeTextBox = New System.Windows.Forms.TextBox
        Me.autoRecordCheckBox = New System.Windows.Forms.CheckBox
        Me.playToneCheckbox = New System.Windows.Forms.CheckBox
        Me.label11 = New System.Windows.Forms.Label
        Me.label12 = New System.Windows.Forms.Label
        Me.globalHandleTextbox = New System.Windows.Forms.TextBox
        Me.GlobalPasswordTextBox = New System.Windows.Forms.TextBox
        Me.label13 = New System.Windows.Forms.Label
        Me.localIpAddressTextbox = New System.Windows.Forms.TextBox
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmIpAddr
        '
        Me.cmIpAddr.Location = New System.Drawing.Point(103, 35)
        Me.cmIpAddr.Name = "cmIpAddr"
        Me.cmIpAddr.Size = New System.Drawing.Size(100, 20)
        Me.cmIpAddr.TabIndex = 2
        Me.cmIpAddr.Text = "192.168.5.227"
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(15, 38)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(80, 16)
        Me.label6.TabIndex = 337
        Me.label6.Text = "CM Name"
        '
        'AesIpAddr
        '
        Me.AesIpAddr.Location = New System.Drawing.Point(103, 9)
        Me.AesIpAddr.Name = "AesIpAddr"
        Me.AesIpAddr.Size = New System.Drawing.Size(100, 20)
        Me.AesIpAddr.TabIndex = 1
        Me.AesIpAddr.Text = "192.168.5.230"
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(15, 9)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(72, 23)
        Me.label5.TabIndex = 335
        Me.label5.Text = "AES IP Addr."
        '
        'password
        '
        Me.password.Location = New System.Drawing.Point(576, 35)
        Me.password.Name = "password"
        Me.password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.password.Size = New System.Drawing.Size(58, 20)
        Me.password.TabIndex = 6
        Me.password.Text = "PASSWORD"
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(511, 35)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(56, 16)
        Me.label4.TabIndex = 333
        Me.label4.Text = "Password"
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(511, 17)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(56, 16)
        Me.label3.TabIndex = 332
        Me.label3.Text = "Extension"
        '
        'extension
        '
        Me.extension.Location = New System.Drawing.Point(576, 17)
        Me.extension.Name = "extension"
        Me.extension.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.extension.Size = New System.Drawing.Size(58, 20)
        Me.extension.TabIndex = 5
        Me.extension.Text = "1003"
        '
        'recordingPassword
        '
        Me.recordingPassword.Location = New System.Drawing.Point(576, 79)
        Me.recordingPassword.Name = "recordingPassword"
        Me.recordingPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.recordingPassword.Size = New System.Drawing.Size(58, 20)
        Me.recordingPassword.TabIndex = 8
        Me.recordingPassword.Text = "PASSWORD"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(511, 79)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(56, 16)
        Me.label1.TabIndex = 342
        Me.label1.Text = "Password"
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(511, 61)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(56, 16)
        Me.label2.TabIndex = 341
        Me.label2.Text = "Extension"
        '
        'recordingExtension
        '
        Me.recordingExtension.Location = New System.Drawing.Point(576, 61)
        Me.recordingExtension.Name = "recordingExtension"
        Me.recordingExtension.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.recordingExtension.Size = New System.Drawing.Size(58, 20)
        Me.recordingExtension.TabIndex = 7
        Me.recordingExtension.Text = "1025"
        '
        'recordButton
        '
        Me.recordButton.Location = New System.Drawing.Point(18, 157)
        Me.recordButton.Name = "recordButton"
        Me.recordButton.Size = New System.Drawing.Size(110, 23)
        Me.recordButton.TabIndex = 345
        Me.recordButton.Text = "Start Recording"
        Me.recordButton.UseVisualStyleBackColor = True
        '
        'registerButton
        '
        Me.registerButton.Location = New System.Drawing.Point(18, 126)
        Me.registerButton.Name = "registerButton"
        Me.registerButton.Size = New System.Drawing.Size(75, 23)
        Me.registerButton.TabIndex = 13
        Me.registerButton.Text = "Register"
        Me.registerButton.UseVisualStyleBackColor = True
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(420, 27)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(78, 13)
        Me.label7.TabIndex = 347
        Me.label7.Text = "Your Extension"
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(388, 60)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(122, 35)
        Me.label8.TabIndex = 348
        Me.label8.Text = "CMAPI Extension which will do the recording"
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.Location = New System.Drawing.Point(127, 145)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(180, 13)
        Me.label9.TabIndex = 349
        Me.label9.Text = "Name of file that is being recorded to"
        '
        'recordedFileName
        '
        Me.recordedFileName.Enabled = False
        Me.recordedFileName.Location = New System.Drawing.Point(322, 142)
        Me.recordedFileName.Name = "recordedFileName"
        Me.recordedFileName.Size = New System.Drawing.Size(308, 20)
        Me.recordedFileName.TabIndex = 350
        '
        'playRecordingButton
        '
        Me.playRecordingButton.Location = New System.Drawing.Point(18, 187)
        Me.playRecordingButton.Name = "playRecordingButton"
        Me.playRecordingButton.Size = New System.Drawing.Size(101, 23)
        Me.playRecordingButton.TabIndex = 351
        Me.playRecordingButton.Text = "Play Recording"
        Me.playRecordingButton.UseVisualStyleBackColor = True
        '
        'fileNameToBePlayed
        '
        Me.fileNameToBePlayed.Location = New System.Drawing.Point(322, 190)
        Me.fileNameToBePlayed.Name = "fileNameToBePlayed"
        Me.fileNameToBePlayed.Size = New System.Drawing.Size(308, 20)
        Me.fileNameToBePlayed.TabIndex = 353
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.Location = New System.Drawing.Point(152, 193)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(155, 13)
        Me.label10.TabIndex = 352
        Me.label10.Text = "Name of file that is to be played"
        '
        'RecordtoPcCheckBox
        '
        Me.RecordtoPcCheckBox.AutoSize = True
        Me.RecordtoPcCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.RecordtoPcCheckBox.Checked = True
        Me.RecordtoPcCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RecordtoPcCheckBox.Location = New System.Drawing.Point(18, 60)
        Me.RecordtoPcCheckBox.Name = "RecordtoPcCheckBox"
        Me.RecordtoPcCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecordtoPcCheckBox.Size = New System.Drawing.Size(128, 17)
        Me.RecordtoPcCheckBox.TabIndex = 10
        Me.RecordtoPcCheckBox.Text = "Record Directly to PC"
        Me.RecordtoPcCheckBox.UseVisualStyleBackColor = True
        '
        'recordedFileSizeLabel
        '
        Me.recordedFileSizeLabel.AutoSize = True
        Me.recordedFileSizeLabel.Location = New System.Drawing.Point(207, 167)
        Me.recordedFileSizeLabel.Name = "recordedFileSizeLabel"
        Me.recordedFileSizeLabel.Size = New System.Drawing.Size(100, 13)
        Me.recordedFileSizeLabel.TabIndex = 355
        Me.recordedFileSizeLabel.Text = "Size of recorded file"
        '
        'recordedFileSizeTextBox
        '
        Me.recordedFileSizeTextBox.Enabled = False
        Me.recordedFileSizeTextBox.Location = New System.Drawing.Point(322, 165)
        Me.recordedFileSizeTextBox.Name = "recordedFileSizeTextBox"
        Me.recordedFileSizeTextBox.Size = New System.Drawing.Size(61, 20)
        Me.recordedFileSizeTextBox.TabIndex = 356
        '
        'autoRecordCheckBox
        '
        Me.autoRecordCheckBox.AutoSize = True
        Me.autoRecordCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.autoRecordCheckBox.Checked = True
        Me.autoRecordCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.autoRecordCheckBox.Location = New System.Drawing.Point(18, 103)
        Me.autoRecordCheckBox.Name = "autoRecordCheckBox"
        Me.autoRecordCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.autoRecordCheckBox.Size = New System.Drawing.Size(162, 17)
        Me.autoRecordCheckBox.TabIndex = 12
        Me.autoRecordCheckBox.Text = "Record all calls automatically"
        Me.autoRecordCheckBox.UseVisualStyleBackColor = True
        '
        'playToneCheckbox
        '
        Me.playToneCheckbox.AutoSize = True
        Me.playToneCheckbox.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.playToneCheckbox.Location = New System.Drawing.Point(18, 81)
        Me.playToneCheckbox.Name = "playToneCheckbox"
        Me.playToneCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.playToneCheckbox.Size = New System.Drawing.Size(144, 17)
        Me.playToneCheckbox.TabIndex = 11
        Me.playToneCheckbox.Text = "Play tone while recording"
        Me.playToneCheckbox.UseVisualStyleBackColor = True
        '
        'label11
        '
        Me.label11.AutoSize = True
        Me.label11.Location = New System.Drawing.Point(219, 12)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(86, 13)
        Me.label11.TabIndex = 359
        Me.label11.Text = "GLOBAL Handle"
        '
        'label12
        '
        Me.label12.AutoSize = True
        Me.label12.Location = New System.Drawing.Point(209, 34)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(98, 13)
        Me.label12.TabIndex = 360
        Me.label12.Text = "GLOBAL Password"
        '
        'globalHandleTextbox
        '
        Me.globalHandleTextbox.Location = New System.Drawing.Point(313, 6)
        Me.globalHandleTextbox.Name = "globalHandleTextbox"
        Me.globalHandleTextbox.Size = New System.Drawing.Size(100, 20)
        Me.globalHandleTextbox.TabIndex = 3
        Me.globalHandleTextbox.Text = "dmccuser"
        '
        'GlobalPasswordTextBox
        '
        Me.GlobalPasswordTextBox.Location = New System.Drawing.Point(313, 31)
        Me.GlobalPasswordTextBox.Name = "GlobalPasswordTextBox"
        Me.GlobalPasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.GlobalPasswordTextBox.Size = New System.Drawing.Size(100, 20)
        Me.GlobalPasswordTextBox.TabIndex = 4
        Me.GlobalPasswordTextBox.Text = "PASSWORD"
        '
        'label13
        '
        Me.label13.AutoSize = True
        Me.label13.Location = New System.Drawing.Point(194, 64)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(87, 13)
        Me.label13.TabIndex = 363
        Me.label13.Text = "Local IP Address"
        '
        'localIpAddressTextbox
        '
        Me.localIpAddressTextbox.Location = New System.Drawing.Point(289, 64)
        Me.localIpAddressTextbox.Name = "localIpAddressTextbox"
        Me.localIpAddressTextbox.Size = New System.Drawing.Size(94, 20)
        Me.localIpAddressTextbox.TabIndex = 9
        Me.toolTip1.SetToolTip(Me.localIpAddressTextbox, "This is the IP Address of the NIC where media will be sent to.")
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(642, 234)
        Me.Controls.Add(Me.localIpAddressTextbox)
        Me.Controls.Add(Me.label13)
        Me.Controls.Add(Me.GlobalPasswordTextBox)
        Me.Controls.Add(Me.globalHandleTextbox)
        Me.Controls.Add(Me.label12)
        Me.Controls.Add(Me.label11)
        Me.Controls.Add(Me.playToneCheckbox)
        Me.Controls.Add(Me.autoRecordCheckBox)
        Me.Controls.Add(Me.recordedFileSizeTextBox)
        Me.Controls.Add(Me.recordedFileSizeLabel)
        Me.Controls.Add(Me.RecordtoPcCheckBox)
        Me.Controls.Add(Me.fileNameToBePlayed)
        Me.Controls.Add(Me.label10)
        Me.Controls.Add(Me.playRecordingButton)
        Me.Controls.Add(Me.recordedFileName)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.registerButton)
        Me.Controls.Add(Me.recordButton)
        Me.Controls.Add(Me.recordingPassword)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.recordingExtension)
        Me.Controls.Add(Me.cmIpAddr)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.AesIpAddr)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.password)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.extension)
        Me.Name = "Form1"
        Me.Text = "Simple Record Application - Build Date 04-18-07"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents autoRecordCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents recordedFileSizeTextBox As System.Windows.Forms.TextBox
    Private WithEvents recordedFileSizeLabel As System.Windows.Forms.Label
    Private WithEvents RecordtoPcCheckBox As System.Windows.Forms.CheckBox
    Private WithEvents fileNameToBePlayed As System.Windows.Forms.TextBox
    Private WithEvents label10 As System.Windows.Forms.Label
    Private WithEvents playRecordingButton As System.Windows.Forms.Button
    Private WithEvents recordedFileName As System.Windows.Forms.TextBox
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents registerButton As System.Windows.Forms.Button
    Private WithEvents recordButton As System.Windows.Forms.Button
    Private WithEvents localIpAddressTextbox As System.Windows.Forms.TextBox
    Private WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents label13 As System.Windows.Forms.Label
    Private WithEvents GlobalPasswordTextBox As System.Windows.Forms.TextBox
    Private WithEvents globalHandleTextbox As System.Windows.Forms.TextBox
    Private WithEvents label12 As System.Windows.Forms.Label
    Private WithEvents label11 As System.Windows.Forms.Label
    Private WithEvents playToneCheckbox As System.Windows.Forms.CheckBox
    Private WithEvents recordingPassword As System.Windows.Forms.TextBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents recordingExtension As System.Windows.Forms.TextBox
    Private WithEvents cmIpAddr As System.Windows.Forms.TextBox
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents AesIpAddr As System.Windows.Forms.TextBox
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents password As System.Windows.Forms.TextBox
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents extension As System.Windows.Forms.TextBox

End Class
