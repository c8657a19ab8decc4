<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PhoneSettingsForm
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
        Me.GbPhoneSettings = New System.Windows.Forms.GroupBox
        Me.TbForwardURI = New System.Windows.Forms.TextBox
        Me.LblForwardURI = New System.Windows.Forms.Label
        Me.LblRingtoneFile = New System.Windows.Forms.Label
        Me.BtnRingtoneBrowse = New System.Windows.Forms.Button
        Me.TbRingtoneFile = New System.Windows.Forms.TextBox
        Me.ChkDND = New System.Windows.Forms.CheckBox
        Me.ChkPlayRingtone = New System.Windows.Forms.CheckBox
        Me.BtnOk = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.GbKeepaliveSettings = New System.Windows.Forms.GroupBox
        Me.TbKeepaliveInterval = New System.Windows.Forms.TextBox
        Me.LblKeepaliveInterval = New System.Windows.Forms.Label
        Me.OfdOpenRingtoneFile = New System.Windows.Forms.OpenFileDialog
        Me.ChkEnableLogging = New System.Windows.Forms.CheckBox
        Me.GbPhoneSettings.SuspendLayout()
        Me.GbKeepaliveSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'GbPhoneSettings
        '
        Me.GbPhoneSettings.Controls.Add(Me.TbForwardURI)
        Me.GbPhoneSettings.Controls.Add(Me.LblForwardURI)
        Me.GbPhoneSettings.Controls.Add(Me.LblRingtoneFile)
        Me.GbPhoneSettings.Controls.Add(Me.BtnRingtoneBrowse)
        Me.GbPhoneSettings.Controls.Add(Me.TbRingtoneFile)
        Me.GbPhoneSettings.Controls.Add(Me.ChkDND)
        Me.GbPhoneSettings.Controls.Add(Me.ChkPlayRingtone)
        Me.GbPhoneSettings.Location = New System.Drawing.Point(12, 12)
        Me.GbPhoneSettings.Name = "GbPhoneSettings"
        Me.GbPhoneSettings.Size = New System.Drawing.Size(365, 72)
        Me.GbPhoneSettings.TabIndex = 0
        Me.GbPhoneSettings.TabStop = False
        Me.GbPhoneSettings.Text = "Phone Settings"
        '
        'TbForwardURI
        '
        Me.TbForwardURI.Location = New System.Drawing.Point(219, 43)
        Me.TbForwardURI.Name = "TbForwardURI"
        Me.TbForwardURI.Size = New System.Drawing.Size(140, 20)
        Me.TbForwardURI.TabIndex = 6
        Me.TbForwardURI.Text = My.MySettings.Default.ForwardURI
        '
        'LblForwardURI
        '
        Me.LblForwardURI.AutoSize = True
        Me.LblForwardURI.Location = New System.Drawing.Point(141, 46)
        Me.LblForwardURI.Name = "LblForwardURI"
        Me.LblForwardURI.Size = New System.Drawing.Size(70, 13)
        Me.LblForwardURI.TabIndex = 5
        Me.LblForwardURI.Text = "Forward URI:"
        '
        'LblRingtoneFile
        '
        Me.LblRingtoneFile.AutoSize = True
        Me.LblRingtoneFile.Location = New System.Drawing.Point(141, 19)
        Me.LblRingtoneFile.Name = "LblRingtoneFile"
        Me.LblRingtoneFile.Size = New System.Drawing.Size(72, 13)
        Me.LblRingtoneFile.TabIndex = 1
        Me.LblRingtoneFile.Text = "Ringtone File:"
        '
        'BtnRingtoneBrowse
        '
        Me.BtnRingtoneBrowse.Location = New System.Drawing.Point(330, 14)
        Me.BtnRingtoneBrowse.Name = "BtnRingtoneBrowse"
        Me.BtnRingtoneBrowse.Size = New System.Drawing.Size(29, 23)
        Me.BtnRingtoneBrowse.TabIndex = 3
        Me.BtnRingtoneBrowse.Text = "..."
        Me.BtnRingtoneBrowse.UseVisualStyleBackColor = True
        '
        'TbRingtoneFile
        '
        Me.TbRingtoneFile.Location = New System.Drawing.Point(219, 16)
        Me.TbRingtoneFile.Name = "TbRingtoneFile"
        Me.TbRingtoneFile.Size = New System.Drawing.Size(115, 20)
        Me.TbRingtoneFile.TabIndex = 2
        Me.TbRingtoneFile.Text = My.MySettings.Default.RingtoneFile
        '
        'ChkDND
        '
        Me.ChkDND.AutoSize = True
        Me.ChkDND.Checked = My.MySettings.Default.DND
        Me.ChkDND.Location = New System.Drawing.Point(6, 45)
        Me.ChkDND.Name = "ChkDND"
        Me.ChkDND.Size = New System.Drawing.Size(129, 17)
        Me.ChkDND.TabIndex = 4
        Me.ChkDND.Text = "Do Not Disturb (DND)"
        Me.ChkDND.UseVisualStyleBackColor = True
        '
        'ChkPlayRingtone
        '
        Me.ChkPlayRingtone.AutoSize = True
        Me.ChkPlayRingtone.Checked = My.MySettings.Default.PlayRingtone
        Me.ChkPlayRingtone.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkPlayRingtone.Location = New System.Drawing.Point(6, 19)
        Me.ChkPlayRingtone.Name = "ChkPlayRingtone"
        Me.ChkPlayRingtone.Size = New System.Drawing.Size(87, 17)
        Me.ChkPlayRingtone.TabIndex = 0
        Me.ChkPlayRingtone.Text = "Play ringtone"
        Me.ChkPlayRingtone.UseVisualStyleBackColor = True
        '
        'BtnOk
        '
        Me.BtnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOk.Location = New System.Drawing.Point(221, 146)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(75, 23)
        Me.BtnOk.TabIndex = 3
        Me.BtnOk.Text = "OK"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(302, 146)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'GbKeepaliveSettings
        '
        Me.GbKeepaliveSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GbKeepaliveSettings.Controls.Add(Me.TbKeepaliveInterval)
        Me.GbKeepaliveSettings.Controls.Add(Me.LblKeepaliveInterval)
        Me.GbKeepaliveSettings.Location = New System.Drawing.Point(12, 87)
        Me.GbKeepaliveSettings.Name = "GbKeepaliveSettings"
        Me.GbKeepaliveSettings.Size = New System.Drawing.Size(365, 50)
        Me.GbKeepaliveSettings.TabIndex = 1
        Me.GbKeepaliveSettings.TabStop = False
        Me.GbKeepaliveSettings.Text = "Keep-Alive Settings"
        '
        'TbKeepaliveInterval
        '
        Me.TbKeepaliveInterval.Location = New System.Drawing.Point(158, 19)
        Me.TbKeepaliveInterval.Name = "TbKeepaliveInterval"
        Me.TbKeepaliveInterval.Size = New System.Drawing.Size(201, 20)
        Me.TbKeepaliveInterval.TabIndex = 1
        Me.TbKeepaliveInterval.Text = My.MySettings.Default.KeepaliveInterval
        '
        'LblKeepaliveInterval
        '
        Me.LblKeepaliveInterval.AutoSize = True
        Me.LblKeepaliveInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LblKeepaliveInterval.Location = New System.Drawing.Point(6, 22)
        Me.LblKeepaliveInterval.Name = "LblKeepaliveInterval"
        Me.LblKeepaliveInterval.Size = New System.Drawing.Size(146, 13)
        Me.LblKeepaliveInterval.TabIndex = 0
        Me.LblKeepaliveInterval.Text = "Keep-alive interval (seconds):"
        '
        'ChkEnableLogging
        '
        Me.ChkEnableLogging.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ChkEnableLogging.AutoSize = True
        Me.ChkEnableLogging.Checked = My.MySettings.Default.EnableLogging
        Me.ChkEnableLogging.Location = New System.Drawing.Point(12, 150)
        Me.ChkEnableLogging.Name = "ChkEnableLogging"
        Me.ChkEnableLogging.Size = New System.Drawing.Size(96, 17)
        Me.ChkEnableLogging.TabIndex = 2
        Me.ChkEnableLogging.Text = "Enable logging"
        Me.ChkEnableLogging.UseVisualStyleBackColor = True
        '
        'PhoneSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 181)
        Me.Controls.Add(Me.ChkEnableLogging)
        Me.Controls.Add(Me.GbKeepaliveSettings)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.GbPhoneSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PhoneSettingsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Phone Settings"
        Me.GbPhoneSettings.ResumeLayout(False)
        Me.GbPhoneSettings.PerformLayout()
        Me.GbKeepaliveSettings.ResumeLayout(False)
        Me.GbKeepaliveSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GbPhoneSettings As System.Windows.Forms.GroupBox
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents GbKeepaliveSettings As System.Windows.Forms.GroupBox
    Friend WithEvents TbKeepaliveInterval As System.Windows.Forms.TextBox
    Friend WithEvents LblKeepaliveInterval As System.Windows.Forms.Label
    Friend WithEvents ChkPlayRingtone As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDND As System.Windows.Forms.CheckBox
    Friend WithEvents TbRingtoneFile As System.Windows.Forms.TextBox
    Friend WithEvents LblRingtoneFile As System.Windows.Forms.Label
    Friend WithEvents BtnRingtoneBrowse As System.Windows.Forms.Button
    Friend WithEvents TbForwardURI As System.Windows.Forms.TextBox
    Friend WithEvents LblForwardURI As System.Windows.Forms.Label
    Friend WithEvents ChkEnableLogging As System.Windows.Forms.CheckBox
    Friend WithEvents OfdOpenRingtoneFile As System.Windows.Forms.OpenFileDialog
End Class
