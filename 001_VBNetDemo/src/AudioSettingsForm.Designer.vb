<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AudioSettingsForm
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
        Me.GbDSP = New System.Windows.Forms.GroupBox()
        Me.LblEchoTail = New System.Windows.Forms.Label()
        Me.NudEchoTail = New System.Windows.Forms.NumericUpDown()
        Me.ChkNoiseReduction = New System.Windows.Forms.CheckBox()
        Me.ChkAEC = New System.Windows.Forms.CheckBox()
        Me.ChkAGC = New System.Windows.Forms.CheckBox()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.GbDSP.SuspendLayout()
        CType(Me.NudEchoTail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GbDSP
        '
        Me.GbDSP.Controls.Add(Me.LblEchoTail)
        Me.GbDSP.Controls.Add(Me.NudEchoTail)
        Me.GbDSP.Controls.Add(Me.ChkNoiseReduction)
        Me.GbDSP.Controls.Add(Me.ChkAEC)
        Me.GbDSP.Controls.Add(Me.ChkAGC)
        Me.GbDSP.Location = New System.Drawing.Point(12, 12)
        Me.GbDSP.Name = "GbDSP"
        Me.GbDSP.Size = New System.Drawing.Size(311, 70)
        Me.GbDSP.TabIndex = 9
        Me.GbDSP.TabStop = False
        Me.GbDSP.Text = "DSP"
        '
        'LblEchoTail
        '
        Me.LblEchoTail.AutoSize = True
        Me.LblEchoTail.Location = New System.Drawing.Point(6, 43)
        Me.LblEchoTail.Name = "LblEchoTail"
        Me.LblEchoTail.Size = New System.Drawing.Size(73, 13)
        Me.LblEchoTail.TabIndex = 5
        Me.LblEchoTail.Text = "Echo tail (ms):"
        '
        'NudEchoTail
        '
        Me.NudEchoTail.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "EchoTail", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.NudEchoTail.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NudEchoTail.Location = New System.Drawing.Point(85, 41)
        Me.NudEchoTail.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.NudEchoTail.Name = "NudEchoTail"
        Me.NudEchoTail.Size = New System.Drawing.Size(46, 20)
        Me.NudEchoTail.TabIndex = 4
        Me.NudEchoTail.Value = My.MySettings.Default.EchoTail
        '
        'ChkNoiseReduction
        '
        Me.ChkNoiseReduction.AutoSize = True
        Me.ChkNoiseReduction.Checked = My.MySettings.Default.NoiseReduction
        Me.ChkNoiseReduction.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkNoiseReduction.Location = New System.Drawing.Point(198, 19)
        Me.ChkNoiseReduction.Name = "ChkNoiseReduction"
        Me.ChkNoiseReduction.Size = New System.Drawing.Size(105, 17)
        Me.ChkNoiseReduction.TabIndex = 2
        Me.ChkNoiseReduction.Text = "Noise Reduction"
        Me.ChkNoiseReduction.UseVisualStyleBackColor = True
        '
        'ChkAEC
        '
        Me.ChkAEC.AutoSize = True
        Me.ChkAEC.Checked = My.MySettings.Default.AEC
        Me.ChkAEC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAEC.Location = New System.Drawing.Point(6, 19)
        Me.ChkAEC.Name = "ChkAEC"
        Me.ChkAEC.Size = New System.Drawing.Size(186, 17)
        Me.ChkAEC.TabIndex = 1
        Me.ChkAEC.Text = "Acoustic Echo Cancellation (AEC)"
        Me.ChkAEC.UseVisualStyleBackColor = True
        '
        'ChkAGC
        '
        Me.ChkAGC.AutoSize = True
        Me.ChkAGC.Checked = My.MySettings.Default.AGC
        Me.ChkAGC.Location = New System.Drawing.Point(143, 42)
        Me.ChkAGC.Name = "ChkAGC"
        Me.ChkAGC.Size = New System.Drawing.Size(162, 17)
        Me.ChkAGC.TabIndex = 0
        Me.ChkAGC.Text = "Automatic gain control (AGC)"
        Me.ChkAGC.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(249, 88)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 15
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnOk
        '
        Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOk.Location = New System.Drawing.Point(168, 88)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(75, 23)
        Me.BtnOk.TabIndex = 14
        Me.BtnOk.Text = "OK"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'AudioSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 122)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.GbDSP)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AudioSettingsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Audio Settings"
        Me.GbDSP.ResumeLayout(False)
        Me.GbDSP.PerformLayout()
        CType(Me.NudEchoTail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GbDSP As System.Windows.Forms.GroupBox
    Friend WithEvents ChkNoiseReduction As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAEC As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAGC As System.Windows.Forms.CheckBox
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents LblEchoTail As System.Windows.Forms.Label
    Friend WithEvents NudEchoTail As System.Windows.Forms.NumericUpDown
End Class
